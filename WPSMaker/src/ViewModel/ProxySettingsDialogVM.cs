using WPSCommon.Util;
using WPSMaker.Model;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// This ViewModel belongs to the ProxySettingsDialog.
    /// </summary>
    public class ProxySettingsDialogVM : WPSCommon.Util.ViewModelBase
    {
        private ProxySettings proxySettings;

        public ProxySettingsDialogVM(ProxySettings proxySettings)
        {
            this.proxySettings = proxySettings;
        }

        /// <summary>
        /// Gets or sets the proxy domain
        /// </summary>
        public string Domain
        {
            get
            {
                return proxySettings.Domain;
            }
            set
            {
                // Only real changes raise PropertyChanged, which avoids redundant notifications
                // when a binding writes back the same value.
                if (value != proxySettings.Domain)
                {
                    proxySettings.Domain = value;
                    RaisePropertyChanged("Domain");
                }
            }
        }

        /// <summary>
        /// Gets or sets the proxy host
        /// </summary>
        public string Host
        {
            get
            {
                return proxySettings.Host;
            }
            set
            {
                if (value != proxySettings.Host)
                {
                    proxySettings.Host = value;
                    RaisePropertyChanged("Host");
                }
            }
        }

        /// <summary>
        /// Gets or sets the proxy password, used by the application to connect to the proxy server.
        /// </summary>
        public string Password
        {
            get
            {
                return proxySettings.Password;                
            }
            set
            {
                if (value != proxySettings.Password)
                {
                    proxySettings.Password = value;
                    RaisePropertyChanged("Password");
                }
            }
        }

        /// <summary>
        /// Gets or sets the proxy port.
        /// </summary>
        public int Port
        {
            get
            {
                return proxySettings.Port;
            }
            set
            {
                if (value != proxySettings.Port)
                {
                    proxySettings.Port = value;
                    RaisePropertyChanged("Port");
                }
            }
        }

        /// <summary>
        /// Gets or sets if a proxy server is used.
        /// </summary>
        public bool UseProxy
        {
            get
            {
                return proxySettings.UseProxy;
            }
            set
            {
                if (value != proxySettings.UseProxy)
                {
                    proxySettings.UseProxy = value;
                    RaisePropertyChanged("UseProxy");
                }
            }
        }

        /// <summary>
        /// Gets or sets the proxy username, used by the application to connect to the proxy server.
        /// </summary>
        public string User
        {
            get
            {
                return proxySettings.User;
            }
            set
            {
                if (value != proxySettings.User)
                {
                    proxySettings.User = value;
                    RaisePropertyChanged("User");
                }
            }
        }
    }
}
