namespace WPSMaker.View.Editor
{
    /// <summary>
    /// Held by an editable page element; builds the in-place editor that the OverlayManager puts
    /// over that element when the user starts to edit it.
    /// </summary>
    public abstract class EditorBaseUCProvider
    {
        public abstract EditorBaseUC GetEditor();
    }
}
