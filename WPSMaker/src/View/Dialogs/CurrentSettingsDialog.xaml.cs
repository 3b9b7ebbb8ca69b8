/*
 * Builds a settings dialog over a WpsDocumentVM with two tabs: a thermal-efficiency table and a
 * set of font-size selectors. The window is its own DataContext, so the XAML binds to the
 * localized column labels and to ThermalEfficiencies. The constructor stores the document view
 * model before running the two Init methods, which both read it, and localizes the UI last. Edits
 * go straight into the document's parameter view models. A changed thermal-efficiency value
 * triggers a heat-input recalculation on every layer of the joint data.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using WPSMaker.View.ViewModel;
using WPSMaker.Util;
using System.Collections.ObjectModel;
using WPSMaker.Model;
using WPSMaker.Domain;
using System.ComponentModel;

namespace WPSMaker.View.Dialogs
{
    public partial class CurrentSettingsDialog : Window, INotifyPropertyChanged
    {
        /// <summary>
        /// Document view model whose style, thermal-efficiency and joint data this dialog reads and
        /// edits in place; only the constructor sets it.
        /// </summary>
        private WpsDocumentVM wpsDocumentVM;
        public WpsDocumentVM WpsDocumentVM
        {
            get
            {
                return wpsDocumentVM;
            }
        }

        public CurrentSettingsDialog(WpsDocumentVM wpsDocumentVM)
        {
            InitializeComponent();
            this.DataContext = this;
            // Must be assigned before InitThermalEfficiency and InitFontData, which both
            // dereference it.
            this.wpsDocumentVM = wpsDocumentVM;
            

            InitThermalEfficiency();
            InitFontData();

            

            WPSCommon.Util.UILocalizer.Instance.LocalizeUI(this);
        }

        /// <summary>
        /// Builds three font-size rows, each driving the TextFontSize parameter of several style
        /// groups at once. The table-header row covers TableHeader and TableDescription. The
        /// table-content row covers the three content groups. The general row covers Value and
        /// Designation. Passing false makes every row edit current values rather than defaults.
        /// </summary>
        private void InitFontData()
        {
            FontSettingsTab.Header = WPSCommon.Util.LocalizationManager.Instance.Localize("Font");
            FontSizeDefaultValuesGroupBox.Header = WPSCommon.Util.LocalizationManager.Instance.Localize("FontSizeDefaultValues");

            List<ParameterVM> TableHeaderVMs = new List<ParameterVM>();
            List<ParameterVM> TableContentVMs = new List<ParameterVM>();
            List<ParameterVM> GeneralVMs = new List<ParameterVM>();

            ParameterGroupVM tableHeaderParametergroupVM = ModelTreeHelper.GetParameterGroupVMByName("TableHeader", wpsDocumentVM.StyleSettingsVM.ParameterGroupVMs);
            TableHeaderVMs.Add(ModelTreeHelper.GetParameterVMForName("TextFontSize", tableHeaderParametergroupVM.ParameterVMs));
            ParameterGroupVM tableDescriptionParametergroupVM = ModelTreeHelper.GetParameterGroupVMByName("TableDescription", wpsDocumentVM.StyleSettingsVM.ParameterGroupVMs);
            TableHeaderVMs.Add(ModelTreeHelper.GetParameterVMForName("TextFontSize", tableDescriptionParametergroupVM.ParameterVMs));

            ParameterGroupVM tableContentParametergroupVM = ModelTreeHelper.GetParameterGroupVMByName("TableContent", wpsDocumentVM.StyleSettingsVM.ParameterGroupVMs);
            TableContentVMs.Add(ModelTreeHelper.GetParameterVMForName("TextFontSize", tableContentParametergroupVM.ParameterVMs));
            ParameterGroupVM nestedTableContentParametergroupVM = ModelTreeHelper.GetParameterGroupVMByName("NestedTableContent", wpsDocumentVM.StyleSettingsVM.ParameterGroupVMs);
            TableContentVMs.Add(ModelTreeHelper.GetParameterVMForName("TextFontSize", nestedTableContentParametergroupVM.ParameterVMs));
            ParameterGroupVM leftAlignedTableContentParametergroupVM = ModelTreeHelper.GetParameterGroupVMByName("LeftAlignedTableContent", wpsDocumentVM.StyleSettingsVM.ParameterGroupVMs);
            TableContentVMs.Add(ModelTreeHelper.GetParameterVMForName("TextFontSize", leftAlignedTableContentParametergroupVM.ParameterVMs));

            ParameterGroupVM valueParametergroupVM = ModelTreeHelper.GetParameterGroupVMByName("Value", wpsDocumentVM.StyleSettingsVM.ParameterGroupVMs);
            GeneralVMs.Add(ModelTreeHelper.GetParameterVMForName("TextFontSize", valueParametergroupVM.ParameterVMs));
            ParameterGroupVM designationParametergroupVM = ModelTreeHelper.GetParameterGroupVMByName("Designation", wpsDocumentVM.StyleSettingsVM.ParameterGroupVMs);
            GeneralVMs.Add(ModelTreeHelper.GetParameterVMForName("TextFontSize", designationParametergroupVM.ParameterVMs));
            
            // Each row preselects the size of the first parameter in its list and writes a new
            // selection to all of them.
            FontSizeDefaultValuesStackpanel.Children.Add(new FontSizeSelectorUC(WPSCommon.Util.LocalizationManager.Instance.Localize("TableHeaderColumnHeader"), TableHeaderVMs, false));
            FontSizeDefaultValuesStackpanel.Children.Add(new FontSizeSelectorUC(WPSCommon.Util.LocalizationManager.Instance.Localize("TableContent"), TableContentVMs, false));
            FontSizeDefaultValuesStackpanel.Children.Add(new FontSizeSelectorUC(WPSCommon.Util.LocalizationManager.Instance.Localize("GeneralData"), GeneralVMs, false));
        }

        /// <summary>
        /// Each label is localized again on every read rather than cached.
        /// </summary>
        public String WeldingProcessNumberColumnLabel
        {
            get
            {
                return WPSCommon.Util.LocalizationManager.Instance.Localize("NumberColumn");
            }
        }

        public String WeldingProcessColumnLabel
        {
            get
            {
                return WPSCommon.Util.LocalizationManager.Instance.Localize("WeldingProcessColumn");
            }
        }

        public String ThermalEfficiencyColumnLabel
        {
            get
            {
                return WPSCommon.Util.LocalizationManager.Instance.Localize("ThermalEfficiencyColumn"); ;
            }
        }

        /// <summary>
        /// Assigned and filled only by InitThermalEfficiency, inside the constructor.
        /// </summary>
        public ObservableCollection<WeldingProcessAndThermalEfficiencyVM> ThermalEfficiencies{ get; private set; }

        

        /// <summary>
        /// Pairs each thermal-efficiency parameter with the welding-process metadata whose Number
        /// equals the parameter's Name. First throws InvalidOperationException if no metadata entry
        /// matches. The welding process view model wraps a fresh process created from that
        /// metadata, and the row only stores it next to the editable efficiency parameter.
        /// </summary>
        private void InitThermalEfficiency()
        {
            ThermalEfficiencyTab.Header = WPSCommon.Util.LocalizationManager.Instance.Localize("ThermalEfficiency");
            ThermalEfficiencyGroupBox.Header = WPSCommon.Util.LocalizationManager.Instance.Localize("ThermalEfficiencyOfWeldingProcesses");
            ThermalEfficiencies = new ObservableCollection<WeldingProcessAndThermalEfficiencyVM>();
            foreach (ParameterVM te in wpsDocumentVM.ThermalEfficiencySettingsVM.ParameterVMs)
            {
                WeldingProcessMetadata wpm = MetadataManager.Instance.Data.WeldingProcessMetadatas.First(e => e.Number == te.Name);

                ThermalEfficiencies.Add(new WeldingProcessAndThermalEfficiencyVM(
                    new WeldingProcessVM(ParameterGeneratorHelper.CreateNewWeldingProcessFromMetadata(wpm), null, null),
                    te, 
                    this.wpsDocumentVM));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Checks the name first, so raising a change for a name that is not a property of this
        /// window throws instead of notifying.
        /// </summary>
        public virtual void OnPropertyChanged(string propertyName)
        {
            VerifyPropertyName(propertyName);

            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                var e = new PropertyChangedEventArgs(propertyName);
                handler(this, e);

            }
        }
        public void VerifyPropertyName(string propertyName)
        {
            // TypeDescriptor looks properties up by exact name: "ThermalEfficiencies" passes,
            // while a misspelt name throws.
            if (TypeDescriptor.GetProperties(this)[propertyName] == null)
            {
                throw new Exception("Invalid property name: " + propertyName);
            }
        }


        /// <summary>
        /// Row item for the thermal-efficiency table. It keeps the document view model so that
        /// edits to the efficiency can refresh the layers that use it.
        /// </summary>
        public class WeldingProcessAndThermalEfficiencyVM
        {
            private WpsDocumentVM documentVM;
            public WeldingProcessVM WeldingProcessVM { get; private set; }
            public ParameterVM ThermalEfficiencyVM { get; private set; }

            public WeldingProcessAndThermalEfficiencyVM(WeldingProcessVM weldingProcessVM, ParameterVM thermalEfficiencyVM, WpsDocumentVM documentVM)
            {
                this.WeldingProcessVM = weldingProcessVM;
                this.ThermalEfficiencyVM = thermalEfficiencyVM;
                this.documentVM = documentVM;
                thermalEfficiencyVM.PropertyChanged += ThermalEfficiencyVM_PropertyChanged;
            }

            private void ThermalEfficiencyVM_PropertyChanged(object sender, PropertyChangedEventArgs e)
            {
                // Only a change of Value recomputes heat input. Every LayerVM in the joint data is
                // refreshed, whichever process it uses.
                if (e.PropertyName == "Value")
                {
                    foreach (LayerVM lvm in documentVM.JointDataVM.LayerVMs)
                    {
                        lvm.UpdateHeatInput();
                    }
                }
            }
        }
    }
}
