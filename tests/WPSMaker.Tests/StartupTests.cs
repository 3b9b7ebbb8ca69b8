/*
 * Runs the settings startup sequence: Initialize, then Load. The first start must leave the user
 * file identical to the shipped one. A later start must keep a saved change instead of copying the
 * shipped file again.
 */
using System.IO;
using WPSMaker.Model;
using Xunit;
using ResourceValues = WPSCommon.Util.ResourceValues;

namespace WPSMaker.Tests
{
    /// <summary>
    /// App's start loads the user settings through UserSettingsManager.Initialize and Load, and
    /// its exit saves them.
    /// </summary>
    [Collection("Program")]
    public class StartupTests : InstalledProgram
    {
        public StartupTests() : base(load: false)
        {
        }

        [Fact]
        public void FirstStartCopiesTheShippedSettingsAndALaterStartKeepsTheUsers()
        {
            var userSettings = UserSettingsManager.Instance;
            userSettings.Initialize(ResourceValues.UserSettings.USER_FILE_PATH);
            userSettings.Load(ResourceValues.UserSettings.USER_FILE_PATH);
            Assert.Equal(File.ReadAllText(ResourceValues.UserSettings.INSTALL_FILE_PATH), File.ReadAllText(ResourceValues.UserSettings.USER_FILE_PATH));

            userSettings.Data.DocumentIdCounter = 3;
            userSettings.Save(ResourceValues.UserSettings.USER_FILE_PATH);
            // Calling Initialize again on an existing user file must not overwrite it; otherwise
            // the counter would revert from 3.
            userSettings.Initialize(ResourceValues.UserSettings.USER_FILE_PATH);
            userSettings.Load(ResourceValues.UserSettings.USER_FILE_PATH);

            Assert.Equal(3, userSettings.Data.DocumentIdCounter);
        }
    }
}
