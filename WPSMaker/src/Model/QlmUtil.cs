using System;
using System.Net;
using QlmLicenseLib;

namespace WPSMaker.Model
{
    public static class QlmUtil
    {
        /// <summary>
        /// Hands the user's proxy settings to the licence-server client; without a proxy (or
        /// without a host) the client gets none.
        /// </summary>
        public static void ApplyProxySettings(QlmLicense qlmLicense)
        {
            ProxySettings proxySettings = UserSettingsManager.Instance.Data.ProxySettings;
            if (proxySettings.UseProxy && !String.IsNullOrEmpty(proxySettings.Host))
            {
                // UriBuilder takes the host with or without a scheme, e.g. "proxy" or "http://proxy".
                var proxy = new WebProxy(new UriBuilder(proxySettings.Host) { Port = proxySettings.Port }.Uri);
                if (!String.IsNullOrEmpty(proxySettings.User))
                {
                    proxy.Credentials = new NetworkCredential(proxySettings.User, proxySettings.Password, proxySettings.Domain);
                }
                qlmLicense.Proxy = proxy;
            }
            else
            {
                qlmLicense.Proxy = null;
            }
        }
    }
}
