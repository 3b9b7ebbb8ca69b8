using System;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms;

namespace WPSMaker.View.Dialogs.JointDesign.CadEditor
{
    /// <summary>
    /// Positions coordinates in the upper left corner of the cad editor control.
    /// The effective visible range that is used in calculations is 
    /// CAD_TOP - CAD_BOTTOM x CAD_LEFT - CAD_RIGHT
    /// 
    /// Xr = Xa / (CAD_RIGHT - CAD_LEFT) * wndwWidth
    /// Yr = Yb / (CAD_TOP - CAD_BOTTOM) * wndwHeight
    /// </summary>    
    public partial class JointDesignEditor : System.Windows.Controls.UserControl, IDisposable
    {
        FormWrapper formWrapper;
        AxCADEditorLib.AxSgCADEditor cadEditor;

        readonly string dxfPath;        
        readonly bool zoomManual;        

        const string verNum = "2.";

        System.Windows.Forms.Integration.WindowsFormsHost host;
        
        /// <summary>
        /// The path is fixed for the control's lifetime; the same file is both loaded and
        /// overwritten by SaveDxf.
        /// </summary>
        public JointDesignEditor(string dxfPath, bool zoomManual)
        {
            this.dxfPath = dxfPath;            
            this.zoomManual = zoomManual;
            InitializeComponent();
        }

        void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            try
            {
                host = new System.Windows.Forms.Integration.WindowsFormsHost();
                host.Loaded += Host_Loaded;
                // The interface file is rewritten on every load, so the embedded copy always
                // replaces whatever the editor stored in the user's profile.
                HideUIElementsViaConfigFile();        

                // The steps below run before the form is attached to the host, so the drawing and
                // hidden controls are in place when the editor first appears.
                formWrapper = new FormWrapper();
                cadEditor = formWrapper.AxSgCADEditor;   
                          
                // Registration is sent first so the later load and commands run against a
                // registered editor.
                Register();
                LoadDxf();
                HideUIElementsViaApi();
                SetLanguage();
                                
                host.Child = formWrapper;
                Frame.Children.Clear();
                Frame.Children.Add(host);
            }
            catch (Exception ex)
            {
                // Any failure in the setup above leaves the frame empty or unchanged; the error is
                // only shown, not rethrown.
                WPSCommon.Util.ErrorHandling.DisplayErrorMessage("ui.SorryTheFileCouldNotBeSaved", ex, true);
            }
        }

        //Configuration file is located at:
        //%appdata%\Roaming\CADSoftTools\CADEditorX 11\Interface.xml        
        void HideUIElementsViaConfigFile()
        {
            string appData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);

            //copy config xml into CADSoftTools configuration
            string cadsoftFolder = Path.Combine(appData, @"CADSoftTools\CADEditorX 11");
            string dest = Path.Combine(cadsoftFolder, "Interface.xml");

            System.Reflection.Assembly assemb = System.Reflection.Assembly.GetExecutingAssembly();
            string manifest = "WPSMaker.View.Dialogs.JointDesign.CadEditor.ConfigFiles.Interface.xml";
            string sourceContent;
            // Throws if the resource name does not match the embedded file's namespace and folder,
            // because the stream is then null.
            using (Stream stream = assemb.GetManifestResourceStream(manifest))
            using (StreamReader reader = new StreamReader(stream))
            {
                sourceContent = reader.ReadToEnd();
                // Creates the folder on first run; existing folders are left as they are.
                Directory.CreateDirectory(cadsoftFolder);
                File.WriteAllText(dest, sourceContent);
            }
        }

        void SetLanguage()
        {
            string lang = WPSCommon.Util.Localization.UILocalizer.Instance.GetCadEditorXLanguge();                        
            DoCommand("SetLanguage " + lang);
        }

        void Register()
        {
            Process(string.Format(
                "<Registration User=\"{0}\" EMail=\"{1}\" Key=\"{2}\"/>",
                "Example User",
                "user@company.example",
                "YOUR-CADEDITORX-REGISTRATION-KEY"
                ));            
        }

        void UserControl_Unloaded(object sender, System.Windows.RoutedEventArgs e)
        {
            // Only detaches the handler; the host is created in Loaded, so an unload without a
            // prior load would throw here.
            host.Loaded -= Host_Loaded;
        }

        /// <summary>
        /// Zoom is applied once the host is loaded, since the editor window needs its real size to
        /// fit or position the view.
        /// </summary>
        void Host_Loaded(object sender, RoutedEventArgs e)
        {           
            //Initiate zoom workflow
            if (zoomManual)
            {
                //Move view to lower left
                Process("<setviewrect Rect=\"0, 100, 0, 100, 0, 0\"/> ");
            }
            else
            {
                DoCommand("FittoWindow");
            }
        }

        void HideUIElementsViaApi()
        {
            DoCommand("commandline, off");  //calls FitToWin
            DoCommand("HideSysButtons");
            DoCommand("HideTabSet");
            DoCommand("HideLayoutPanel");
            DoCommand("HideMenuButton");
            DoCommand("HideRibbonAdditionalButtons");            
            DoCommand("Favorites,off");
        }

        void LoadDxf()
        {            
            // The path is escaped because it is placed inside an XML attribute; quotes or
            // ampersands would otherwise break the request.
            string load = "<load file=\"" + System.Security.SecurityElement.Escape(dxfPath) + "\"/>";
            Process(load);
        }

        /// <summary>
        /// Saves the dxf file. Extention .dxf is crucial otherwise the commands below do not work
        /// </summary>
        public void SaveDxf()
        {
            //save with options makes four lines into one: 
            //<AcDb3dSolidDimensionsCount>0</AcDb3dSolidDimensionsCount>
            
            string save = "<save><ExportParams FileName=\"" 
                + System.Security.SecurityElement.Escape(dxfPath) + "\" Format = \".dxf\" >" 
                + "<Version>AutoCAD2004</Version>"
                + "<IsConvertImageToOLE>True</IsConvertImageToOLE >"
                + "</ExportParams></save>";
            
            Process(save);
        }

        /// <summary>
        /// Has some weird efficiency problems with large xml returns, consider using a different method
        /// such as Windows API SendMessage() for a more direct approach.
        /// </summary>
        public bool GetDirtyState()
        {            
            // Throws a null reference if the reply lacks an Output element with a changed
            // attribute.
            string returnXml = Process("<getdrawingchanged/>");

            using (Stream str = GenerateStreamFromString(returnXml))
            {
                var xmlDoc = new System.Xml.XmlDocument();
                xmlDoc.Load(str);

                var changedAttribute = xmlDoc.SelectSingleNode("//Output/@changed");

                // The comparison is case-sensitive, so only the exact value "true" counts as
                // changed.
                return changedAttribute.Value == "true";
            }            
        }

        private Stream GenerateStreamFromString(string s)
        {
            MemoryStream stream = new MemoryStream();
            StreamWriter writer = new StreamWriter(stream);
            writer.Write(s);
            writer.Flush();
            // Rewinds so the XML loader reads from the start instead of the end of the written
            // text.
            stream.Position = 0;
            return stream;
        }

        string DoCommand(string arg)
        {
            //XML text for Command is 
            //<command text="%1">... <command text="%n"/>
            //or
            //<SgCommands> ... XML with array and parameters...</SgCommands>
            string data = "";
            //Alle kommas im gesamten text suchen.
            foreach (string s in arg.Split(','))
            {
                // Each comma-separated part becomes its own command, e.g. "Favorites,off" gives
                // two commands, "Favorites" and "off".
                string t = s.Trim();
                // On/off and true/false parts get no leading line break, so they follow their
                // command on the same line.
                if (t != "on" && t != "off" && t != "true" && t != "false")
                    data += "\n  ";
                //jeder Text muss als eigenständiges Command erkannt werden,
                //auch Parameter innerhalb eines Texts. Wichtig wegen layer Palette off.
                data += "<command text=\"" + t + "\"/>";
            }

            return Process(data);
        }

        string Process(string arg)
        {
            string data = "<?xml version=\"1.0\" encoding=\"UTF-8\"?>";
            // The version attribute joins verNum with "0", giving "2.0".
            data += "\n<cadsofttools version=\"";
            data += verNum;
            data += "0\">";
            data += arg;
            data += "\n</cadsofttools>";

            return cadEditor.ProcessXML(data);
        }

        public void Dispose()
        {
            formWrapper.Dispose();
            cadEditor.Dispose();
        }
    }
}
