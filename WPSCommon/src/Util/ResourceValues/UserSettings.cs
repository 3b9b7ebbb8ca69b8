/*
 * Gives the locations of user_settings.xml: the template shipped with the install and the per-user
 * copy.
 */
namespace WPSCommon.Util.ResourceValues
{
    public static class UserSettings
    {
        /// <summary>
        /// Folder name used for sample files.
        /// </summary>
        public const string SAMPLE_PATH = "WPS Maker 2";
        private const string FILENAME = "user_settings.xml";

        public static readonly string INSTALL_FILE_PATH = UserDataFolder.GetApplicationPath() + "Resources\\" + FILENAME;
        public static readonly string USER_FILE_PATH = UserDataFolder.Get_2_0_0_Path() + FILENAME;
    }
}
