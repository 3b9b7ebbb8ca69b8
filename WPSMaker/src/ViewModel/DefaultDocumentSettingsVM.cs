using System.Windows.Input;
using WPSCommon.Util;
using WPSMaker.Logic;
using WPSMaker.Model;
using WPSMaker.Domain;
using WPSMaker.Util;
using ResourceValues = WPSCommon.Util.ResourceValues;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// ViewModel for the default document settings
    /// </summary>
    public class DefaultDocumentSettingsVM : ViewModelBase
    {
        private RelayCommand<object> _resetDocumentTemplateCmd;

        #region Properties

        /// <summary>
        /// String format of the wps documents name
        /// </summary>
        public string DocumentIdFormat
        {
            get
            {
                return UserSettingsManager.Instance.Data.DocumentIdFormat;
            }
            set
            {
                // Writes go straight to the shared user settings; the check skips redundant
                // assignments.
                if (UserSettingsManager.Instance.Data.DocumentIdFormat != value)
                {
                    UserSettingsManager.Instance.Data.DocumentIdFormat = value;
                }
            }
        }

        /// <summary>
        /// Description for the DocumentIDFormat Property
        /// </summary>
        public string DocumentIdFormatHelp
        {
            get
            {
                // Help text for the format placeholder; %n stands for the counter, shown here with
                // value 1.
                return "%n ... 1";
            }
        }
        public ICommand ResetDocumentTemplateCmd
        {
            get
            {
                if (_resetDocumentTemplateCmd == null)
                {
                    _resetDocumentTemplateCmd = new RelayCommand<object>
                    (
                        param => //Execute
                        {
                            // Builds a fresh document from defaults and overwrites the user
                            // template file with it.
                            // The template takes no document number: the counter is kept.
                            int counter = DocumentIdCounter;
                            WpsDocument wpsDocument = WpsDocumentLogic.CreateNew(true);
                            WpsDocumentLogic.Save(wpsDocument, ResourceValues.DocumentTemplates.USER_FILE_PATH);
                            DocumentIdCounter = counter;
                        }
                    );
                }
                return _resetDocumentTemplateCmd;
            }
        }

        /// <summary>
        /// Integer value for the next ID that is used for new documents
        /// </summary>
        public int DocumentIdCounter
        {
            get
            {
                // The counter lives in user settings, so changes here affect numbering of the next
                // new document.
                return UserSettingsManager.Instance.Data.DocumentIdCounter;
            }
            set
            {
                if (UserSettingsManager.Instance.Data.DocumentIdCounter != value)
                {
                    UserSettingsManager.Instance.Data.DocumentIdCounter = value;
                }
            }
        }
        #endregion Properties
    }
}
