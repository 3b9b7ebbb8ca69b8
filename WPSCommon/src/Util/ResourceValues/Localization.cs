/*
 * Holds the settings for language dictionaries: file extension, folder and fallback culture.
 */
namespace WPSCommon.Util.ResourceValues
{
    public static class Localization
    {
        public const string DICT_EXTENSION = ".lang";
        public static readonly string DICT_PATH = UserDataFolder.GetApplicationPath () + "Resources\\";
        /// <summary>
        /// Used when no dictionary exists for the requested culture.
        /// </summary>
        public const string FALLBACK_LANGUAGE = "en-US";
        public const string HYPHENATION_SEPARATOR = "|";
    }
}
