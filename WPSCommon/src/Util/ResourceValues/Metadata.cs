/*
 * Gives the path of metadata.xml in the install Resources folder.
 */
using WPSCommon.Util;

namespace WPSCommon.Util.ResourceValues
{
    public static class Metadata
    {
        private const string FILENAME = "metadata.xml";
        public static readonly string INSTALL_FILE_PATH = UserDataFolder.GetApplicationPath() + "Resources\\" + FILENAME;
    }
}
