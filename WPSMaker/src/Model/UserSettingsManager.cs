/*
 * Manages the shared UserSettings object and the files around it. Initialize puts the installed
 * default file in place only when the target file is absent, and Load and Save read and write Data
 * as XML. CopySamples mirrors the sample folder tree into a folder under the user's Personal
 * folder, overwriting files of the same name, and shows errors instead of throwing.
 * UpgradeUserSettingsFromSoldetia copies a whole older settings directory into the 2.0.0 data path
 * when that directory holds user_settings.xml, and returns whether it copied.
 */
using System;
using System.IO;
using WPSCommon.Util;
using ResourceValues = WPSCommon.Util.ResourceValues;


namespace WPSMaker.Model
{
    public class UserSettingsManager
    {

        #region Singleton

        static UserSettingsManager _instance = null;
        public static UserSettingsManager Instance
        {
            get
            {
                if (_instance == null) 
                    _instance = new UserSettingsManager();
                return UserSettingsManager._instance;
            }
        }
        #endregion



        /// <summary>
        /// Null until Create or Load has run.
        /// </summary>
        public UserSettings Data
        {
            get;
            private set;
        }


        // Copy samples to users' data folder
        public void CopySamples()
        {
            try
            {
                // Get whole path to sample files
                string SourcePath = WPSCommon.Util.UserDataFolder.GetApplicationPath() + "Resources\\Samples";

                // Get destination folder    
                string DocumentsWPSMaker2Path = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "WPS Maker 2");

                // Check + copy samples to the data folder
                if (Directory.Exists(SourcePath))
                {
                    //Copy source subfolder structure to destination
                    if (Directory.Exists(DocumentsWPSMaker2Path) == false)
                    { Directory.CreateDirectory(DocumentsWPSMaker2Path); }
                        // With AllDirectories every nested folder is created before the files are
                        // copied, so each File.Copy target folder exists; folders that already
                        // exist are left as they are.
                        foreach (var indir in Directory.GetDirectories(SourcePath, "*", SearchOption.AllDirectories))
                        {
                            Directory.CreateDirectory((indir.Replace(SourcePath, DocumentsWPSMaker2Path)));
                    }

                    //Copy source files to destination folders
                    foreach (var infile in Directory.GetFiles(SourcePath, "*.*", SearchOption.AllDirectories))
                    {
                        // The destination is found by swapping the source prefix, so
                        // Samples\X\a.wps becomes WPS Maker 2\X\a.wps. Overwrite is true, so each
                        // run replaces earlier copies, including any the user has changed.
                        File.Copy(infile, (infile.Replace(SourcePath, DocumentsWPSMaker2Path)), true);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any failure is shown and then swallowed, so the caller goes on as if the copy
                // had finished.
                WPSCommon.Util.ErrorHandling.DisplayErrorMessage("ui.SorryTheSampleFilesCouldNotBeCreated", ex, true);
            }
        }



        public void Create()
        {
            this.Data = new UserSettings();
        }

        public void Delete(string filename)
        {
            // Nothing happens when the file is missing.
            if (File.Exists(filename))
            {
                File.Delete(filename);
            }
        }

        public void Initialize(string filename)
        {
            // An existing file is kept, so the user's settings are never reset here.
            if (!File.Exists(filename))
            {
                File.Copy(ResourceValues.UserSettings.INSTALL_FILE_PATH, filename);
            }
        }

        public void Load(string filename)
        {
            // Replaces Data as a whole; unlike the metadata load, nothing is linked afterwards.
            this.Data = WPSCommon.Util.Serializing.Serializing.XmlDesearialize<UserSettings>(filename);
        }

        public void Save(string filename)
        {
            // Exceptions are not caught here and go to the caller.
            WPSCommon.Util.Serializing.Serializing.XmlSerialize<UserSettings>(filename, Data);
        }

        public bool UpgradeUserSettingsFromSoldetia()
        {
            string Filename = "user_settings.xml";
            string sourceDirectory = Path.Combine( Environment.GetFolderPath( Environment.SpecialFolder.ApplicationData ),
                                                   "Pelletia GmbH International",
                                                   "WPS Maker",
                                                   "2.0.0");

            // Only the presence of this one file decides whether anything is copied; without it
            // the method changes nothing and returns false.
            if ( File.Exists( Path.Combine(sourceDirectory, Filename) ) )
            {
                string targetDirectory = UserDataFolder.Get_2_0_0_Path();

                //Kopieren des Verzeichnisses aus 2.0.0 --> immer kopieren
                foreach (string directory in Directory.GetDirectories(sourceDirectory, "*", SearchOption.AllDirectories))
                {
                    Directory.CreateDirectory(directory.Replace(sourceDirectory, targetDirectory));
                }

                foreach (string file in Directory.GetFiles(sourceDirectory, "*.*", SearchOption.AllDirectories))
                {
                    // Overwrite is true, so files already in the target directory are replaced by
                    // the older ones.
                    File.Copy(file, file.Replace(sourceDirectory, targetDirectory), true);
                }
                
                return true;
            }

            return false;
        }
    }
}
