namespace WPSMaker.View.Styling.StyleInstruction
{
	/// <summary>
	/// One style setting of a style sheet entry; it styles those objects that implement the
	/// matching IText* interface of WpsPaper and leaves all others unchanged.
	/// </summary>
	public abstract class StyleInstruction
	{
		public abstract void StyleObject(object obj);
	}
}
