/*
 * Gives two paths to settings.xml: the copy shipped in the install Resources folder and the
 * per-user copy.
 */
namespace WPSCommon.Util.ResourceValues
{
    public static class InstallationSettings
    {
        private const string FILENAME = "settings.xml";

        public static readonly string INSTALL_FILE_PATH = UserDataFolder.GetApplicationPath() + "Resources\\" + FILENAME;

        public static readonly string USER_FILE_PATH = UserDataFolder.Get_2_0_0_Path() + "Resources\\" + FILENAME;
    }
}
