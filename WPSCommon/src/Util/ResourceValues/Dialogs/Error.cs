/*
 * Holds the text used by error dialogs. Values starting with "ui." are keys looked up through the
 * localizer. The FALLBACK_ entries are fixed English text for cases where localization is
 * unavailable, such as a language or configuration file that failed to load.
 */
namespace WPSCommon.Util.ResourceValues.Dialogs
{
    public static class Error
    {
        //Localization key strings
        public const string AT_LEAST_ONE_GAS_FILE_HAS_GOT_THE_WRONG_FORMAT = "ui.AtLeastOneGasFileHasGotTheWrongFormat";
        /// <summary>
        /// Each key constant must match an entry in the language files, or the lookup cannot find
        /// its translation.
        /// </summary>
        public const string DEMO_VERSION_ERROR_MESSAGE = "ui.DemoVersionErrorMessage";
        public const string DETAILED_ERROR_MESSAGE = "ui.DetailedErrorMessage";
        /// <summary>
        /// This is the untranslated counterpart of DETAILED_ERROR_MESSAGE.
        /// </summary>
        public const string FALLBACK_DETAILED_ERROR_MESSAGE = "Detailed error message:"; // Fallback for Localizer

        //Other constants
        public static readonly string FALLBACK_SORRY_THE_USER_CONFIGURATION_FILE_COULD_NOT_BE_LOADED_EXIT = "Sorry, the user configuration file could not be loaded. Invalid File: \"" + UserSettings.USER_FILE_PATH + "\". To prevent further errors, WPS Maker is closing now.";
        /// <summary>
        /// The fallback messages ending in EXIT describe failures after which the application
        /// closes.
        /// </summary>
        public const string FALLBACK_SORRY_AN_INTERNAL_PROBLEM_WAS_DETECTED_EXIT = "Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.";
        public const string FALLBACK_SORRY_THE_CONFIGRUATION_FILE_COULD_NOT_BE_LOADED_EXIT = "Sorry, the configuration file could not be loaded. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.";
        public const string FALLBACK_SORRY_THE_CONFIGRUATION_FILE_COULD_NOT_BE_SAVED = "Sorry, the configuration file could not be saved.";
        public const string FALLBACK_SORRY_THE_LANGUAGE_FILE_COULD_NOT_BE_LOADED_EXIT = "Sorry, the language file could not be loaded. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.";
        /// <summary>
        /// English counterpart of SORRY_THERE_WAS_AN_ERROR_LABEL, used as a dialog title.
        /// </summary>
        public const string FALLBACK_SORRY_THERE_WAS_AN_ERROR_LABEL = "Sorry, there was an error";
        public const string JOINT_DESIGN_SORRY_THERE_WAS_A_PROBLEM_WITH_THE_FILE_FORMAT = "ui.dlg.jd.SorryThereWasAProblemWithTheFileFormat";
        public const string SORRY_THE_FILE_COULD_NOT_BE_SAVED = "ui.SorryTheFileCouldNotBeSaved";
        public const string SORRY_THE_SAMPLE_FILES_COULD_NOT_BE_CREATED = "ui.SorryTheSampleFilesCouldNotBeCreated";
        public const string SORRY_THERE_WAS_A_PROBLEM_ACCESSING_THE_FILE = "ui.SorryThereWasAProblemAccessingTheFile";
        public const string SORRY_THERE_WAS_A_PROBLEM_WITH_THE_FILE_FORMAT = "ui.SorryThereWasAProblemWithTheFileFormat";
        public const string SORRY_THERE_WAS_A_PROBLEM_WITH_THE_FILE_VERSION = "ui.SorryThereWasAProblemWithTheFileVersion";
        public const string SORRY_THERE_WAS_A_PROBLEM_WITH_THE_TEMPLATE_FILE = "ui.SorryThereWasAProblemWithTheTemplateFile";
        /// <summary>
        /// ErrorHandling looks up this same key, written out as a literal string, for its dialog
        /// titles.
        /// </summary>
        public const string SORRY_THERE_WAS_AN_ERROR_LABEL = "ui.SorryThereWasAnError";
        /// <summary>
        /// Unlike the constants around it, this is display text rather than a key.
        /// </summary>
        public const string THE_CONFIGURATION_FILE_IS_DAMAGED = "The configuration file is damaged.";  // no translations
        public const string THE_DOCUMENT_IS_DAMAGED_OR_NOT_COMPATIBLE = "ui.TheDocumentIsDamagedOrNotCompatible";
    }
}
