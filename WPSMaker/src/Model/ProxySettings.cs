/*
 * Serializable proxy connection settings; the constructor starts with the proxy off, an empty
 * domain, host, user and password, and port 80.
 */
using System;

namespace WPSMaker.Model
{
    [Serializable()]
    public class ProxySettings
    {
        public ProxySettings()
        {
            UseProxy = false;
            Domain = "";
            Host = "";
            Password = "";
            Port = 80;
            User = "";
        }

        public string Domain { get; set; }
        public string Host { get; set; }
        public string Password { get; set; }
        public int Port { get; set; }
        public bool UseProxy { get; set; }
        public string User { get; set; }
    }
}
