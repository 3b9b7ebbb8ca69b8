using System;
using System.IO;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Logic;
using WPSMaker.Model;
using ResourceValues = WPSCommon.Util.ResourceValues;

namespace WPSMaker.Tests
{
    /// <summary>
    /// The program reads its own fixed paths: the shipped Resources beside the executable (here the
    /// test host) and the user's files in the user data folder. Each test gets the shipped files put
    /// where an installation puts them, and a user folder without earlier settings, template or user
    /// catalogues; both are put back afterwards. Unless told otherwise the program's data is loaded.
    /// The deriving classes share the collection "Program", since the program keeps singletons.
    /// </summary>
    public abstract class InstalledProgram : IDisposable
    {
        protected static readonly string UserFolder = UserDataFolder.Get_2_0_0_Path().TrimEnd('\\');
        private static readonly string Shipped = Path.Combine(Path.GetDirectoryName(typeof(InstalledProgram).Assembly.Location), "Resources");
        private static readonly string[] UserFiles =
        {
            "user_settings.xml", "default.wpsx",
            "Resources/BaseMetals/data/user.csv", "Resources/FillerMetals/data/user.csv", "Resources/Gases/data/user.csv"
        };

        private readonly Installed installed = new Installed();

        protected InstalledProgram(bool load = true)
        {
            string target = UserDataFolder.GetApplicationPath() + "Resources";
            foreach (string file in Directory.GetFiles(Shipped, "*", SearchOption.AllDirectories))
            {
                File.Copy(file, installed.Keep(target + file.Substring(Shipped.Length)), true);
            }
            foreach (string name in UserFiles)
            {
                File.Delete(installed.Keep(Path.Combine(UserFolder, name)));
            }
            if (load)
            {
                UserSettingsManager.Instance.Create();
                MetadataManager.Instance.Load(ResourceValues.Metadata.INSTALL_FILE_PATH);
                ReadCatalogues();
            }
        }

        protected static void ReadCatalogues()
        {
            BaseMetalManager.Instance.ReadBaseMetalFiles();
            FillerMetalManager.Instance.ReadFillerMetalFiles();
            GasManager.Instance.ReadGasFiles();
        }

        /// <summary>
        /// A new document as the main window makes it, with the rebuild requests counted.
        /// </summary>
        protected static WpsDocument NewDocument(out Func<int> rebuilds)
        {
            var document = WpsDocumentLogic.CreateFromTemplate();
            int count = 0;
            document.RebuildRequired += (s, e) => count++;
            document.ResetDirty();
            rebuilds = () => count;
            return document;
        }

        public void Dispose()
        {
            installed.Dispose();
        }
    }
}
