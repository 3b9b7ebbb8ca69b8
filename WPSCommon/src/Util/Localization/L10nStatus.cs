namespace WPSCommon.Util.Localization
{
    /// <summary>
    /// Outcome of the most recent lookup of a localizer.
    /// </summary>
    public enum L10nStatus
    {
        FOUND,
        NOT_FOUND
    }
}
