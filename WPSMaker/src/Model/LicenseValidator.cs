using QlmLicenseLib;
using WPSCommon.Util.Localization;

namespace WPSMaker.Model
{
    /// <summary>
    /// Checks the licence keys through the licence-server client.
    /// </summary>
    public class LicenseValidator
    {
        public LicenseValidator()
        {
            QlmLicense = new QlmLicense();
        }

        public QlmLicense QlmLicense { get; private set; }

        /// <summary>
        /// Returns true only if the client accepts the keys for this computer. Without an
        /// activation key or a computer key the licence needs activation and is not valid.
        /// </summary>
        public bool ValidateLicense(string activationKey, string computerKey, string computerID, ref bool needsActivation, ref string errorMessage)
        {
            if (string.IsNullOrEmpty(activationKey) || string.IsNullOrEmpty(computerKey))
            {
                needsActivation = true;
                errorMessage = UILocalizer.Instance.LocalizeWithUIPrefix("dlg.ld.ActivationRequired");
                return false;
            }

            needsActivation = false;
            return QlmLicense.ValidateLicense(activationKey, computerKey, computerID, ref errorMessage);
        }
    }
}
