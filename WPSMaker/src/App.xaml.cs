/*
 * Loads the user settings and, on first run, copies the samples. It then sets the UI language and
 * loads the metadata and the three catalogues before the licence check, so the main window finds
 * all of them in place. After showing the window it may offer to remove old ClickOnce
 * installations.
 */
using System.IO;
using System.Windows;
using WPSCommon.Util.Localization;
using WPSCommon.View.Dialogs;
using WPSMaker.Domain;
using WPSMaker.Model;
using ResourceValues = WPSCommon.Util.ResourceValues;

namespace WPSMaker
{
    /// <summary>
    /// Start-up: user settings, UI language, metadata, the catalogues and the licence check, then
    /// the main window. The user settings are saved on exit.
    /// </summary>
    public partial class App : Application
    {
        /// <summary>
        /// True while a valid, activated licence is present; saving, printing and export ask it.
        /// </summary>
        public bool LicenseCheck { get; private set; }

        public void CheckLicense()
        {
            var lv = new LicenseValidator();
            QlmUtil.ApplyProxySettings(lv.QlmLicense);

            string activationKey = string.Empty;
            string computerKey = string.Empty;
            lv.QlmLicense.ReadKeys(ref activationKey, ref computerKey);

            bool needsActivation = false;
            string errorMessage = string.Empty;
            // An empty computer key counts as unlicensed without calling the validator.
            // needsActivation and errorMessage are filled but not read here, so only
            // ValidateLicense's return value decides.
            LicenseCheck = computerKey.Length > 0 &&
                lv.ValidateLicense(activationKey, computerKey, System.Environment.MachineName, ref needsActivation, ref errorMessage);
        }

        private void Application_Startup(object sender, StartupEventArgs e)
        {
            var userSettings = UserSettingsManager.Instance;
            // The upgrade step runs only when no user settings file exists yet, and it runs before
            // Initialize and Load read that file.
            if (!File.Exists(ResourceValues.UserSettings.USER_FILE_PATH))
            {
                userSettings.UpgradeUserSettingsFromSoldetia();
            }
            userSettings.Initialize(ResourceValues.UserSettings.USER_FILE_PATH);
            userSettings.Load(ResourceValues.UserSettings.USER_FILE_PATH);
            if (userSettings.Data.IsFirstRun)
            {
                userSettings.CopySamples();
                // The cleared flag is set in memory only; it reaches the file when
                // Application_Exit saves the settings.
                userSettings.Data.IsFirstRun = false;
            }

            UILocalizer.Instance.SetLanguage(userSettings.Data.UILanguage);
            MetadataManager.Instance.Load(ResourceValues.Metadata.INSTALL_FILE_PATH);
            BaseMetalManager.Instance.ReadBaseMetalFiles();
            FillerMetalManager.Instance.ReadFillerMetalFiles();
            GasManager.Instance.ReadGasFiles();
            CheckLicense();

            MainWindow = new MainWindow();
            MainWindow.Show();

            // Because of &&, the dialog appears only when a ClickOnce installation is found, and
            // uninstalling happens only if the dialog returns true.
            if (ClickOnceCleaner.CheckIsClickOnceInstalled() && UpdateCleanupNotificationDialog.ShowDialog(MainWindow))
            {
                ClickOnceCleaner.UninstallClickOnceInstallations();
            }
        }

        private void Application_Exit(object sender, ExitEventArgs e)
        {
            UserSettingsManager.Instance.Save(ResourceValues.UserSettings.USER_FILE_PATH);
        }
    }
}
