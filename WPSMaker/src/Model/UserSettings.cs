/*
 * Per-user settings serialized to XML with the root element WPSMakerUserSettings, with Version
 * written as an attribute. The constructor supplies first-run defaults and creates the nested
 * license and proxy settings so that neither starts null.
 */
using System;
using System.Xml.Serialization;

namespace WPSMaker.Model
{
    [Serializable()]
    [XmlRoot(Namespace = "http://www.pelletia.example/wps-maker/user_settings", ElementName = "WPSMakerUserSettings")]
    public class UserSettings
    {
        public UserSettings()
        {
            Version = WPSCommon.Util.ProductVersionHelper.GetMajorMinorBuild();
            IsFirstRun = true;
            UILanguage = "en-US";
            // DocumentIdCounter and DocumentIdFormat feed SetNewDocumentNumber, which raises the
            // counter after each use; the default format holds only the %n placeholder.
            DocumentIdCounter = 1;
            DocumentIdFormat = "%n";
            DisplayFieldBorderOnMouseContact = true;
            UseDarkFieldHighlightColor = false;

            LicenseSettings = new LicenseSettings();
            ProxySettings = new ProxySettings();
        }

        [XmlAttribute]
        public string Version { get; set; }

        public bool DisplayFieldBorderOnMouseContact { get; set; }
        public int DocumentIdCounter { get; set; }
        public string DocumentIdFormat { get; set; }
        public bool IsFirstRun { get; set; }
        public LicenseSettings LicenseSettings { get; set; }
        public ProxySettings ProxySettings { get; set; }
        public string UILanguage { get; set; }
        public bool UseDarkFieldHighlightColor { get; set; }
    }
}
