// Stand-in for the licence-server client library (QlmLicenseLib): only the members WPS Maker
// calls. It always refuses: no keys are read or stored, every validation and activation fails
// with an error text, and no newer version is reported. It opens no network connection.
using System.Net;

namespace QlmLicenseLib
{
    public class QlmLicense
    {
        private const string NotAvailable = "The licence server client is not available in this build.";

        public QlmLicense()
        {
            DefaultWebServiceUrl = string.Empty;
        }

        public string DefaultWebServiceUrl { get; set; }

        public int MajorVersion { get; set; }

        public int MinorVersion { get; set; }

        public int ProductID { get; set; }

        /// <summary>
        /// Held only; nothing connects through it.
        /// </summary>
        public IWebProxy Proxy { get; set; }

        /// <summary>
        /// Refuses: the reply is the error text.
        /// </summary>
        public bool ActivateLicense(string webServiceUrl, string licenseKey, string computerID, string computerName, string version, string userData, ref string outXml)
        {
            outXml = NotAvailable;
            return false;
        }

        /// <summary>
        /// Reports no version: returns "" and empty texts.
        /// </summary>
        public string GetLatestVersion(string webServiceUrl, int productID, int majorVersion, int minorVersion, ref string downloadUrl, ref string releaseNotes, ref string hashCode)
        {
            downloadUrl = string.Empty;
            releaseNotes = string.Empty;
            hashCode = string.Empty;
            return string.Empty;
        }

        /// <summary>
        /// Refuses every reply.
        /// </summary>
        public bool ParseResults(string xml, ref ILicenseInfo info, ref string errorMessage)
        {
            errorMessage = NotAvailable;
            return false;
        }

        /// <summary>
        /// Yields empty keys.
        /// </summary>
        public void ReadKeys(ref string activationKey, ref string computerKey)
        {
            activationKey = string.Empty;
            computerKey = string.Empty;
        }

        /// <summary>
        /// Stores nothing.
        /// </summary>
        public void StoreKeys(string activationKey, string computerKey)
        {
        }

        /// <summary>
        /// Refuses every key.
        /// </summary>
        public bool ValidateLicense(string activationKey, string computerKey, string computerID, ref string errorMessage)
        {
            errorMessage = NotAvailable;
            return false;
        }
    }
}
