// Stand-in for the licence data type of the licence-server client library (QlmLicenseLib):
// only the members WPS Maker calls.
namespace QlmLicenseLib
{
    public interface ILicenseInfo
    {
        string ActivationKey { get; set; }

        string ComputerKey { get; set; }
    }

    public class LicenseInfo : ILicenseInfo
    {
        public string ActivationKey { get; set; }

        public string ComputerKey { get; set; }
    }
}
