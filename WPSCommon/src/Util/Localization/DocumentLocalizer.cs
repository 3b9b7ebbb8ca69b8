namespace WPSCommon.Util.Localization
{
    /// <summary>
    /// Localizes the texts of the document in the document's own language.
    /// </summary>
    public class DocumentLocalizer : LocalizerBase
    {
        #region Singleton

        private static DocumentLocalizer _instance;

        /// <summary>
        /// Gets the single instance of the DocumentLocalizer class.
        /// </summary>
        public static DocumentLocalizer Instance
        {
            get
            {
                if (_instance == null)
                    _instance = new DocumentLocalizer();
                return _instance;
            }
        }

        #endregion

        /// <summary>
        /// A found text comes back without its hyphenation marks.
        /// </summary>
        public override string Localize(string invariant)
        {
            string localized = base.Localize(invariant);
            if (Status == L10nStatus.FOUND)
            {
                return localized.Replace(ResourceValues.Localization.HYPHENATION_SEPARATOR, "");
            }
            return localized;
        }

        /// <summary>
        /// Keeps the hyphenation marks, for texts that the Hyphenator breaks into lines.
        /// </summary>
        public string LocalizeWithHypenInfo(string invariant)
        {
            return base.Localize(invariant);
        }
    }
}
