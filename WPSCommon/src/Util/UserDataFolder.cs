using System;
using System.IO;
using System.Windows.Forms;

namespace WPSCommon.Util
{
    public static class UserDataFolder
    {
        private static string applicationPath;

        public static string GetApplicationPath ()
        {
            if ( applicationPath == null )
            {
                //Application.StartupPath == C:\Program Files\WPSMaker 4.3\
                applicationPath = Application.StartupPath + "\\";
                if ( !Directory.Exists ( applicationPath ) )
                {
                    applicationPath = "";
                }
            }

            return applicationPath;
        }

        /* path = C:/Users/xxxx-xxxx/AppData/Roaming/<company>/WPS Maker/2.0.0	-> Windows 7 */
        private static string path;

        /// <summary>
        /// Returns the path to the WPS Maker 2.0.0 resource folder, which is located in the user (roaming) data folder. 
        /// </summary>
        /// <returns>A path string, returns null if path could not be created</returns>
        public static string Get_2_0_0_Path ()
        {
            if ( path == null )
            {
                path = System.IO.Path.Combine (
                    Environment.GetFolderPath ( Environment.SpecialFolder.ApplicationData ),
                    GetCompanyName (), GetProductName (), "2.0.0" 
                    ) + "\\";

                if ( !Directory.Exists ( path ) )
                {
                    // Try to create the directory.
                    Directory.CreateDirectory ( path );
                }
            }

            return path;
        }

        private static string GetCompanyName () { return "EVNEZO.CO GmbH"; }         //implemented due to retrieving the incorrect name "Microsoft"

        private static string GetProductName () { return "WPS Maker"; }         //implemented due to retrieving the incorrect name
    }
}
