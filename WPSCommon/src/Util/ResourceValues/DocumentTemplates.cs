/*
 * Gives the path of the default document file in the per-user data folder.
 */
using WPSCommon.Util;

namespace WPSCommon.Util.ResourceValues
{
    public static class DocumentTemplates
    {
        private const string FILENAME = "default.wpsx";

        public static readonly string USER_FILE_PATH = UserDataFolder.Get_2_0_0_Path () +  FILENAME;
    }
}
