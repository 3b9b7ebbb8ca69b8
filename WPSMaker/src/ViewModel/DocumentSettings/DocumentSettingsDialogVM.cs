/*
 * Collects the view models that a document settings dialog binds to, taking them from an existing
 * document view model. The constructor stores its inputs, then InitComponents builds one
 * thermal-efficiency entry per parameter view model. It also creates a font settings view model
 * over the styling and style settings and passes the document's head data through.
 */
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;
using System.Collections.ObjectModel;

namespace WPSMaker.ViewModel.DocumentSettings
{
    using WPSCommon.Util;

    public class DocumentSettingsDialogVM : ViewModelBase
    {
        #region Private fields

        private StyleSettingsVM styleSettingsVM;
        private StylingSettings stylingSettings;
        private ThermalEfficiencySettingsVM thermalEfficiencySettingsVM;
        private IWpsDocumentActions wpsDocActions;
        private WpsDocumentVM wpsDocumentVM;


        #endregion


        #region Constructors and destructor

        public DocumentSettingsDialogVM(WpsDocumentVM wpsDocumentVM, StylingSettings stylingSettings, IWpsDocumentActions wpsDocActions)
        {
            this.wpsDocActions = wpsDocActions;

            this.wpsDocumentVM = wpsDocumentVM;
            this.thermalEfficiencySettingsVM = wpsDocumentVM.ThermalEfficiencySettingsVM;
            this.styleSettingsVM = wpsDocumentVM.StyleSettingsVM;
            this.stylingSettings = stylingSettings;

            // InitComponents reads the fields assigned above, so it has to run last.
            this.InitComponents();
        }

        #endregion


        #region Public properties

        public FontSettingsVM FontSettings { get; private set; }

        public HeadDataVM HeadData { get; private set; }

        public ObservableCollection<WeldingProcessAndThermalEfficiencyVM> ThermalEfficiencies { get; private set; }

        #endregion



        private void InitComponents()
        {
            this.ThermalEfficiencies = new ObservableCollection<WeldingProcessAndThermalEfficiencyVM>();

            foreach (var parameterVM in this.thermalEfficiencySettingsVM.ParameterVMs)
            {
                // Every entry is given the same layer view model collection from the document's
                // joint data.
                this.ThermalEfficiencies.Add(new WeldingProcessAndThermalEfficiencyVM(parameterVM, this.wpsDocumentVM.JointDataVM.LayerVMs));
            }

            this.FontSettings = new FontSettingsVM(this.stylingSettings, this.styleSettingsVM, this.wpsDocActions);

            // The dialog exposes the document view model's own head data object, not a separate
            // one.
            this.HeadData = wpsDocumentVM.HeadDataVM;
        }
    }
}
