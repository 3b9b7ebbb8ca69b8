/*
 * Decides whether Windows has a file type registered for an extension such as ".pdf", given with
 * its leading dot. It checks two places: the machine-wide class key under HKEY_CLASSES_ROOT and
 * the current user's Explorer OpenWithList key.
 */
using Microsoft.Win32;

namespace WPSCommon.Util
{
    public static class FileType
    {
        public static bool IsKnown ( string dotWithExtension )
        {
            using ( RegistryKey cr_regKey = Registry.ClassesRoot.OpenSubKey ( dotWithExtension ) )       
            using ( RegistryKey cu_regKey = Registry.CurrentUser.OpenSubKey ( @"Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" + dotWithExtension + @"\OpenWithList" ) )
                {
                    // The result is false only when the class key is missing and the user's
                    // OpenWithList key is missing or has no subkeys. Any other combination counts
                    // as known.
                    if ( cr_regKey == null && ( cu_regKey == null || cu_regKey.SubKeyCount == 0 ) )
                    {
                        //The file extension has no file type assigned
                        return false;
                    }
                }

            return true;
        }
    }
}
