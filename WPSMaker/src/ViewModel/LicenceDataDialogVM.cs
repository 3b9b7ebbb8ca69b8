/*
 * Backs the licence dialog: reads any stored keys at construction, checks them and shows the
 * resulting status. Activation either validates keys entered by hand against the computer ID, or
 * sends the licence key to the licence web service and parses the reply for a computer key. In
 * both paths a successful result stores the keys through the licence object and reports success in
 * ResultText; failures and exceptions become a localized message with the detail appended. The
 * proxy settings are applied to the licence object before the stored keys are read, and again
 * after the proxy dialog closes.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using QlmLicenseLib;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSMaker.Model;
using WPSMaker.View.Dialogs;
using WPSMaker.ViewModel;
using System.Text;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// This ViewModel belongs to the LicenceDataDialog.
    /// </summary>
    public class LicenceDataDialogVM : WPSCommon.Util.ViewModelBase
    {
        private RelayCommand<string> _activateLicenceCmd;
        private string _computerID;
        private string _computerKey;
        private bool _isManualActivation;
        private string _licenseKey;
        private RelayCommand<string> _openProxySettingsCmd;
        private RelayCommand<string> _removeLicenceCmd;
        private string _resultText;

        /// <summary>
        /// Filled through ref by ReadKeys in LoadData; they stay empty when no keys are stored.
        /// </summary>
        private string activationKey = string.Empty;
        private string computerKey = string.Empty;
        private LicenseValidator lv;

        /// <summary>
        /// Sent unchanged with each online activation request, together with qlmVersion.
        /// </summary>
        private string qlmUserData = string.Empty;
        private string qlmVersion = "5.0.00";

        public LicenceDataDialogVM()
        {
            InitComponents();
        }

        /// <summary>
        /// Commad to unlock the software
        /// </summary>
        public ICommand ActivateLicenceCmd
        {
            get
            {
                if (_activateLicenceCmd == null)
                {
                    // Created on first access and then reused for every later binding.
                    _activateLicenceCmd = new RelayCommand<string>((param) =>
                    {
                        ActivateLicence();
                    });
                }
                return _activateLicenceCmd;
            }
        }

        /// <summary>
        /// Gets or sets the machine ID
        /// </summary>
        public string ComputerID
        {
            get { return _computerID; }
            set { SetProperty<string>(ref _computerID, value, "ComputerID"); }
        }

        /// <summary>
        /// Gets or sets the machine key
        /// </summary>
        public string ComputerKey
        {
            get { return _computerKey; }
            set { SetProperty<string>(ref _computerKey, value, "ComputerKey"); }
        }

        /// <summary>
        /// Gets or sets weather the manual activation option is used
        /// </summary>
        public bool IsManualActivation
        {
            get { return _isManualActivation; }
            set { SetProperty<bool>(ref _isManualActivation, value, "IsManualActivation"); }
        }

        /// <summary>
        /// Gets or sets the license key entered by the user
        /// </summary>
        public string LicenseKey
        {
            get { return _licenseKey; }
            set { SetProperty<string>(ref _licenseKey, value, "LicenseKey"); }
        }

        /// <summary>
        /// Open the ProxySettings dialog
        /// </summary>
        public ICommand OpenProxySettingsCmd
        {
            get
            {
                if (_openProxySettingsCmd == null)
                {
                    _openProxySettingsCmd = new RelayCommand<string>((param) =>
                    {
                        // The proxy dialog edits the user settings object in place, so the
                        // settings are re-applied to the licence object once the modal dialog
                        // closes. Single expects exactly one active window to act as owner.
                        new View.Dialogs.ProxySettingsDialog(new ProxySettingsDialogVM(UserSettingsManager.Instance.Data.ProxySettings)) { Owner = Application.Current.Windows.OfType<Window>().Single(i => i.IsActive) }.ShowDialog();
                        QlmUtil.ApplyProxySettings(lv.QlmLicense);
                    });
                }
                return _openProxySettingsCmd;
            }
        }

        /// <summary>
        /// Command to remove a licence from the PC
        /// </summary>
        public ICommand RemoveLicenceCmd
        {
            get
            {
                if (_removeLicenceCmd == null)
                {
                    _removeLicenceCmd = new RelayCommand<string>((param) =>
                    {
                        // Storing empty keys removes the licence from this PC; the displayed keys
                        // are cleared too, while ResultText is left as it was.
                        lv.QlmLicense.StoreKeys(string.Empty, string.Empty);
                        LicenseKey = string.Empty;
                        ComputerKey = string.Empty;
                    });
                }
                return _removeLicenceCmd;
            }
        }

        /// <summary>
        /// Gets or sets the result text.
        /// </summary>
        public string ResultText
        {
            get { return _resultText; }
            set { SetProperty<string>(ref _resultText, value, "ResultText"); }
        }

        private void ActivateLicence()
        {
            try
            {
                // Manual path: nothing is sent over the network; the entered licence key and
                // computer key are checked locally against ComputerID.
                if (IsManualActivation)
                {
                    var errMsg = string.Empty;

                    var mustBeActivatedonline = false;
                    var success = lv.ValidateLicense(LicenseKey, ComputerKey, ComputerID, ref mustBeActivatedonline, ref errMsg);
                    if (success)
                    {
                        ResultText = UILocalizer.Instance.Localize("ui.dlg.ld.ActivationSuccess");
                        lv.QlmLicense.StoreKeys(LicenseKey, ComputerKey);
                    }
                    else
                    {
                        ResultText = AssembleErrorMessage(errMsg);
                    }
                }
                else
                {
                    // Online path: the machine name serves as both the machine ID and the computer
                    // name in the request.
                    var machineID = GetMachineID();
                    string out_xml = string.Empty;

                    bool success = lv.QlmLicense.ActivateLicense(lv.QlmLicense.DefaultWebServiceUrl, LicenseKey, machineID, System.Environment.MachineName, qlmVersion, qlmUserData, ref out_xml);

                    ILicenseInfo info = new LicenseInfo();
                    var errMsg = string.Empty;
                    // The service reply XML is parsed; its result decides success, and on success
                    // it supplies the computer key that is shown and stored.
                    success = lv.QlmLicense.ParseResults(out_xml, ref info, ref errMsg);
                    if (success)
                    {
                        ResultText = UILocalizer.Instance.Localize("ui.dlg.ld.ActivationSuccess");
                        ComputerKey = info.ComputerKey;
                        info.ActivationKey = LicenseKey;
                        lv.QlmLicense.StoreKeys(info.ActivationKey, info.ComputerKey);
                    }
                    else
                    {
                        ResultText = ResultText = AssembleErrorMessage(errMsg);
                    }
                }
            }
            catch (System.Exception ex)
            {
                ResultText = ResultText = AssembleErrorMessage(ex.Message);
            }
        }

        /// <summary>
        /// Builds three parts: the localized failure line, a newline plus the localized detail
        /// heading plus a newline, then the given detail text.
        /// </summary>
        private string AssembleErrorMessage(string detailedMessage)
        {
            var result = new StringBuilder();
            result.Append(UILocalizer.Instance.Localize("ui.dlg.ld.ActivationFailure"));
            result.Append('\n' + UILocalizer.Instance.Localize("ui.DetailedErrorMessage") + '\n');
            result.Append(detailedMessage);

            return result.ToString();
        }

        /// <summary>
        /// The machine name is used both for the displayed computer ID and for validating stored
        /// keys at load.
        /// </summary>
        private string GetMachineID()
        {
            return System.Environment.MachineName;
        }

        private void InitComponents()
        {
            lv = new LicenseValidator();
            _licenseKey = "";
            _isManualActivation = false;
            _computerKey = "";

            LoadData();
        }

        /// <summary>
        /// Runs from the constructor, so it assigns backing fields directly and raises no change
        /// notifications. An activation key alone only fills the key box; validation runs only when
        /// a computer key is also stored, and otherwise the status reads as activation required.
        /// </summary>
        private void LoadData()
        {
            Boolean licenceIsActivated = false;

            QlmUtil.ApplyProxySettings(lv.QlmLicense);

            lv.QlmLicense.ReadKeys(ref activationKey, ref computerKey);
            if (activationKey.Length > 0)
            {
                _licenseKey = activationKey;
            }

            if (computerKey.Length > 0)
            {
                var mustBeActivatedonline = false;
                var errMsg = string.Empty;
                licenceIsActivated = lv.ValidateLicense(activationKey, computerKey, GetMachineID(), ref mustBeActivatedonline, ref errMsg);
                _computerKey = computerKey;
            }

            if (licenceIsActivated)
            {
                _resultText = UILocalizer.Instance.LocalizeWithUIPrefix("dlg.ld.ActivationSuccess");
            }
            else
            {
                _resultText = UILocalizer.Instance.LocalizeWithUIPrefix("dlg.ld.ActivationRequired");
            }
            _computerID = GetMachineID();
        }
    }
}
