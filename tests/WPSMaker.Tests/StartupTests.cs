using System;
using System.IO;
using System.Linq;
using WPSCommon.Util.Localization;
using WPSMaker.Domain;
using WPSMaker.Logic;
using WPSMaker.Model;
using WPSMaker.Util;
using Xunit;
using ResourceValues = WPSCommon.Util.ResourceValues;

namespace WPSMaker.Tests
{
    /// <summary>
    /// App is a WPF Application and cannot be made here; these tests take the steps of
    /// App.Application_Startup, CheckLicense and Application_Exit that need no window, in App's order.
    /// </summary>
    [Collection("Program")]
    public class StartupTests : InstalledProgram
    {
        public StartupTests() : base(load: false)
        {
        }

        /// <summary>
        /// Returns what App.LicenseCheck would be.
        /// </summary>
        private static bool Start()
        {
            var userSettings = UserSettingsManager.Instance;
            if (!File.Exists(ResourceValues.UserSettings.USER_FILE_PATH))
            {
                userSettings.UpgradeUserSettingsFromSoldetia();
            }
            userSettings.Initialize(ResourceValues.UserSettings.USER_FILE_PATH);
            userSettings.Load(ResourceValues.UserSettings.USER_FILE_PATH);
            if (userSettings.Data.IsFirstRun)
            {
                userSettings.CopySamples();
                userSettings.Data.IsFirstRun = false;
            }

            UILocalizer.Instance.SetLanguage(userSettings.Data.UILanguage);
            MetadataManager.Instance.Load(ResourceValues.Metadata.INSTALL_FILE_PATH);
            ReadCatalogues();

            var lv = new LicenseValidator();
            QlmUtil.ApplyProxySettings(lv.QlmLicense);
            string activationKey = string.Empty;
            string computerKey = string.Empty;
            lv.QlmLicense.ReadKeys(ref activationKey, ref computerKey);
            bool needsActivation = false;
            string errorMessage = string.Empty;
            return computerKey.Length > 0 &&
                lv.ValidateLicense(activationKey, computerKey, Environment.MachineName, ref needsActivation, ref errorMessage);
        }

        [Fact]
        public void FirstStartInstallsSettingsLoadsDataAndRefusesTheLicence()
        {
            Assert.False(Start());

            Assert.Equal(File.ReadAllText(ResourceValues.UserSettings.INSTALL_FILE_PATH), File.ReadAllText(ResourceValues.UserSettings.USER_FILE_PATH));
            Assert.False(UserSettingsManager.Instance.Data.IsFirstRun);
            Assert.Equal("en-US", UILocalizer.Instance.Language);
            Assert.Equal("New WPS document", UILocalizer.Instance.LocalizeWithUIPrefix("NewWPSDocument"));
            Assert.Equal(3, BaseMetalManager.Instance.BaseMetals.Count);
            Assert.Equal(3, FillerMetalManager.Instance.FillerMetals.Count);
            Assert.Equal(3, GasManager.Instance.Gases.Count());

            // The main window then opens a new document from the loaded metadata and settings.
            var document = WpsDocumentLogic.CreateFromTemplate();
            Assert.Single(document.JointData.Layers);
            Assert.Equal("1", ModelTreeHelper.GetParameterForName("WPSNumber", document.HeadData.Parameters).Value);
        }

        [Fact]
        public void SettingsSavedOnExitAreKeptByTheNextStart()
        {
            Start();
            WpsDocumentLogic.CreateFromTemplate();
            WpsDocumentLogic.CreateFromTemplate();
            UserSettingsManager.Instance.Save(ResourceValues.UserSettings.USER_FILE_PATH);

            Start();
            Assert.Equal(3, UserSettingsManager.Instance.Data.DocumentIdCounter);
            Assert.False(UserSettingsManager.Instance.Data.IsFirstRun);
        }
    }
}
