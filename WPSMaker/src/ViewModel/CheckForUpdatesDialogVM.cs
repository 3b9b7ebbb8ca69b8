/*
 * Drives the check-for-updates dialog. A command queries the licensing service for the latest
 * version and compares it with the local one. If the latest is newer, the bound properties receive
 * a message, the release notes and the download link. If not, a message dialog reports that the
 * running version is current. Other commands open the download link and edit the proxy settings.
 * Proxy settings are applied to the same license object before each query and after each edit.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSCommon.View.Dialogs;
using WPSMaker.View.Dialogs;
using WPSMaker.Domain;
using WPSMaker.Model;

namespace WPSMaker.ViewModel
{
    public class CheckForUpdatesDialogVM : ViewModelBase
    {
        #region Fields
        private RelayCommand<object> _checkForUpdatesCmd;
        private string _latestVersion;
        private string _latestVersionURL;
        private RelayCommand<string> _openHyperlinkCmd;
        private RelayCommand<object> _openProxySettingsCmd;
        private string _releaseNotes;
        private LicenseValidator lv;
        #endregion 

        public CheckForUpdatesDialogVM()
        {
            lv = new LicenseValidator();
            // The properties start as empty strings, so the bound fields stay blank until a newer
            // version is found.
            _latestVersionURL = "";
            _releaseNotes = "";
            _latestVersion = "";
        }
    
        public ICommand CheckForUpdatesCmd
        {
            get
            {
                // The command is created once, on first access, through the ref field. A null
                // can-execute argument is passed.
                return GetRelayCommand<object>(ref _checkForUpdatesCmd,
                    param => this.CheckForUpdates(),
                    null);
            }
        }

        public string LatestVersion
        {
            get
            {
                return _latestVersion;
            }
            set
            {
                SetProperty<string>(ref _latestVersion, value, "LatestVersion");
            }
        }

        public string LatestVersionURL
        {
            get
            {
                return _latestVersionURL;
            }
            set
            {
                SetProperty<string>(ref _latestVersionURL, value, "LatestVersionURL");
            }
        }

        public ICommand OpenHyperlinkCmd
        {
            get
            {
                return GetRelayCommand<string>(ref _openHyperlinkCmd,
                    param =>
                    {
                        // A blank link does nothing. Any exception from starting the link's
                        // handler is swallowed, so a failed launch changes nothing visible.
                        if (!String.IsNullOrWhiteSpace(LatestVersionURL))
                        {
                            try
                            {
                                System.Diagnostics.Process.Start(LatestVersionURL);
                            }
                            catch (Exception)
                            {
                            }
                        }
                    },
                    null);
            }
        }

        public ICommand OpenProxySettingsCmd
        {
            get
            {
                return GetRelayCommand<object>(ref _openProxySettingsCmd,
                    param =>
                    {
                        ProxySettingsDialogVM vm = new ProxySettingsDialogVM(UserSettingsManager.Instance.Data.ProxySettings);
                        ProxySettingsDialog dialog = new ProxySettingsDialog(vm);
                        // Single throws unless exactly one window is active when the command runs.
                        dialog.Owner = Application.Current.Windows.OfType<Window>().Single(i => i.IsActive);
                        
                        dialog.ShowDialog();
                        // Re-applies the settings edited in the dialog, which are shared through
                        // UserSettingsManager, so the next query uses them.
                        QlmUtil.ApplyProxySettings(lv.QlmLicense);
                    },
                    null);
            }
        }

        public string ReleaseNotes
        {
            get
            {
                return _releaseNotes;
            }
            set
            {
                SetProperty<string>(ref _releaseNotes, value, "ReleaseNotes");
            }
        }

        private void CheckForUpdates()
        {
            String downloadURL = string.Empty;
            String releaseNotes = string.Empty;
            String hashCode = string.Empty;

            // The local version has three parts (major.minor.build), so its Revision is -1.
            System.Version localVersion = new System.Version(ProductVersionHelper.GetMajorMinorBuild());
            System.Version latestVersion = null;

            QlmUtil.ApplyProxySettings(lv.QlmLicense);
            String latestVersionStr = lv.QlmLicense.GetLatestVersion(lv.QlmLicense.DefaultWebServiceUrl, lv.QlmLicense.ProductID,
                lv.QlmLicense.MajorVersion, lv.QlmLicense.MinorVersion,
                ref downloadURL, ref releaseNotes, ref hashCode);

            // An empty reply counts as "no newer version", because it falls back to the local
            // version.
            if (latestVersionStr.Length > 0)
            {
                latestVersion = new System.Version(latestVersionStr);
                if (latestVersion.Revision >= 0)
                {
                    latestVersion = new System.Version(latestVersion.Major, latestVersion.Minor, latestVersion.Build);
                }
            }
            else
            {
                latestVersion = localVersion;
            }

            if (latestVersion > localVersion)
            {
                try
                {
                    // If the localized format string is invalid, LatestVersion stays unchanged,
                    // but the release notes and link below are still set.
                    LatestVersion = String.Format(UILocalizer.Instance.LocalizeWithUIPrefix("dlg.cu.LatestVersionFormatString"), localVersion.ToString(), latestVersion.ToString());
                }
                catch (Exception)
                {
                }
                ReleaseNotes = releaseNotes;
                LatestVersionURL = downloadURL;
            }
            else
            {
                UniformMessageDialog dialog = new UniformMessageDialog("dlg.cu.YouAreRunningLatest", "dlg.cu.windowtitle", null, true, "OK");
                // The first window in the application's window collection becomes the owner, not
                // necessarily the active one.
                dialog.Owner = Application.Current.Windows[0];
                dialog.ShowDialog();
            }
        }
    }
}
