/*
 * Wraps one WpsDocument for the views and holds its editing state: the dirty flag, the displayed
 * file path, the saved flag and the display toggles. The constructor creates one child view model
 * per document section, passing each of them this instance. It then builds a style sheet from the
 * style settings. Layer and electrode commands change the model through WpsDocumentLogic and then
 * call the optional WpsDocumentBuilder to render the document again. The display toggles write the
 * document's display settings or a local flag, show or hide parameters, and rebuild. Any exception
 * in these paths shows a fixed message and ends the process with exit code 1.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Input;
using WPSCommon.Interfaces;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Logic;
using WPSMaker.View.Controller;
using WPSMaker.Domain.ParameterLists;
using WPSMaker.Model;
using WPSMaker.View.Styling.StyleInstruction;

namespace WPSMaker.View.ViewModel
{
    public class WpsDocumentVM : PropertyChangedBase, INotifyPropertyChanged
    {
        /// <summary>
        /// This is a localization key, not a file name; the constructor looks it up to get the
        /// placeholder path of an unsaved document.
        /// </summary>
        private const string NEW_WPS_DOCUMENT_FILENAME = "NewWPSDocument";

        #region Fields

        /// <summary>
        /// Used only to call BuildDocument after a change. The same instance is handed to
        /// JointDataVM, so both can trigger rebuilds of one document.
        /// </summary>
        private WpsDocumentBuilder wpsDocumentBuilder;
        private WpsDocument wpsDocument;

        private bool _dirty;
        private string _filePath;
        private bool _wasSaved;
        private StyleSettingsVM _styleSettingsVM;
        private ThermalEfficiencySettingsVM _thermalEfficiencySettingsVM;
        private HeadDataVM _headDataVM;
        private WeldDataVM _weldDataVM;
        private JointDataVM _jointDataVM;
        private HeatTreatmentDataVM _heatTreatmentDataVM;
        private FootDataVM _footDataVM;

        #endregion //Fields

        #region Constructor

        /// <summary>
        /// The builder may be null. The electrode and layout commands and the heat-treatment and
        /// empty-field setters check for that.
        /// </summary>
        public WpsDocumentVM(WpsDocument wpsDocument, WpsDocumentBuilder wpsDocumentBuilder)
        {
            this.wpsDocument = wpsDocument;
            this.wpsDocumentBuilder = wpsDocumentBuilder;

            // The style settings view model has to exist before GenerateStyleSheet runs at the end
            // of the constructor, because that method iterates its parameter groups.
            this.StyleSettingsVM = new StyleSettingsVM(wpsDocument.StyleSettings, this);
            this.ThermalEfficiencySettingsVM = new ThermalEfficiencySettingsVM(wpsDocument.ThermalEfficiencySettings, this);
            this.HeadDataVM = new HeadDataVM(wpsDocument.HeadData, this);
            this.WeldDataVM = new WeldDataVM(wpsDocument.WeldData, this);
            this.JointDataVM = new JointDataVM(wpsDocument.JointData, this, wpsDocumentBuilder);
            this.HeatTreatmentDataVM = new HeatTreatmentDataVM(wpsDocument.HeatTreatmentData, this);
            this.FootDataVM = new FootDataVM(wpsDocument.FootData, this);

            // Resets the flag once all child view models exist. The setter raises a notification
            // only if the flag is true at this point, because _dirty starts out false.
            Dirty = false;
            // The path starts out as the localized placeholder text, not as a location on disk.
            FilePath = LocalizationManager.Instance.Localize(NEW_WPS_DOCUMENT_FILENAME);
            // Writes the field instead of the property, so that construction neither runs
            // HideOrDisplayEmptyParameters nor calls BuildDocument.
            _isDisplayEmptyFields = true;

            // Runs last, after StyleSettingsVM has been assigned.
            GenerateStyleSheet();
        }

        #endregion //Constructor

        #region Properties

        public WpsDocument WpsDocument
        {
            get { return this.wpsDocument; }
        }

        #region ViewModel (public) 

        public bool Dirty
        {
            get { return _dirty; }
            set
            {
                // Like the other setters here, this raises PropertyChanged only when the value
                // actually changes.
                if (_dirty != value)
                {
                    _dirty = value;
                    OnPropertyChanged("Dirty");
                }
            }
        }

        public string FilePath
        {
            get { return _filePath; }
            set
            {
                if (_filePath != value)
                {
                    _filePath = value;
                    OnPropertyChanged("FilePath");
                }
            }
        }

        public bool WasSaved
        {
            get { return _wasSaved; }
            set
            {
                if (_wasSaved != value)
                {
                    _wasSaved = value;
                    OnPropertyChanged("WasSaved");
                }
            }
        }

        public StyleSettingsVM StyleSettingsVM
        {
            get { return _styleSettingsVM; }
            set
            {
                if (_styleSettingsVM != value)
                {
                    _styleSettingsVM = value;
                    OnPropertyChanged("StyleSettingsVM");
                }
            }
        }

        public ThermalEfficiencySettingsVM ThermalEfficiencySettingsVM
        {
            get { return _thermalEfficiencySettingsVM; }
            set
            {
                // Unlike its sibling setters, this one has no equality check, so assigning the
                // same instance still raises PropertyChanged.
                _thermalEfficiencySettingsVM = value;
                OnPropertyChanged("ThermalEfficiencySettingsVM");
            }
        }

        public HeadDataVM HeadDataVM
        {
            get { return _headDataVM; }
            set
            {
                if (_headDataVM != value)
                {
                    _headDataVM = value;
                    OnPropertyChanged("HeadDataVM");
                }
            }
        }

        public WeldDataVM WeldDataVM
        {
            get { return _weldDataVM; }
            set
            {
                if (_weldDataVM != value)
                {
                    _weldDataVM = value;
                    OnPropertyChanged("WeldDataVM");
                }
            }
        }

        public JointDataVM JointDataVM
        {
            get { return _jointDataVM; }
            set
            {
                if (_jointDataVM != value)
                {
                    _jointDataVM = value;
                    OnPropertyChanged("JointDataVM");
                }
            }
        }

        public HeatTreatmentDataVM HeatTreatmentDataVM
        {
            get { return _heatTreatmentDataVM; }
            set
            {
                if (_heatTreatmentDataVM != value)
                {
                    _heatTreatmentDataVM = value;
                    OnPropertyChanged("HeatTreatmentDataVM");
                }
            }
        }

        public FootDataVM FootDataVM
        {
            get { return _footDataVM; }
            set
            {
                if (_footDataVM != value)
                {
                    _footDataVM = value;
                    OnPropertyChanged("FootDataVM");
                }
            }
        }

        /// <summary>
        /// Replaces StyleSheet with a new dictionary that has one entry per style parameter group,
        /// keyed by the group's Name. Each entry holds one StyleInstruction per parameter, in
        /// parameter order, built from the parameter's NativeName and the string form of its
        /// NativeFirstValue. For example, a group with three parameters maps to a list of three
        /// instructions. Two groups with the same Name make Dictionary.Add throw ArgumentException,
        /// and a null NativeFirstValue throws NullReferenceException.
        /// </summary>
        public void GenerateStyleSheet()
        {
            // A fresh dictionary is created on every call, so any caller holding the previous
            // instance keeps the old values.
            StyleSheet = new Dictionary<string,List<StyleInstruction>>();
            foreach (var paramGroupVM in this.StyleSettingsVM.ParameterGroupVMs)
            {
                var styleInstructions = new List<StyleInstruction>();
                StyleSheet.Add(paramGroupVM.Name, styleInstructions);

                foreach (var paramVM in paramGroupVM.ParameterVMs)
                {
                    styleInstructions.Add(StyleInstructionFactory.GetStyleInstruction(paramVM.NativeName, paramVM.NativeFirstValue.ToString()));
                }
            }
        }
        public Dictionary<string, List<StyleInstruction>> StyleSheet { get; private set; }

        /// <summary>
        /// With unhide true the remark is always shown. With false it is hidden only if its rich
        /// text is empty, and otherwise it keeps its current state. After that, every layer passes
        /// the same flag to Hide on its direct parameters, on the parameters inside its groups and,
        /// when it has a welding process, on that process's parameters and groups.
        /// </summary>
        public void HideOrDisplayEmptyParameters(bool unhide)
        {
            if (unhide)
            {
                this.JointDataVM.RemarkVM.Hidden = false;
            }
            else if (this.JointDataVM.RemarkVM.RichTextLength <= 0)
            {
                this.JointDataVM.RemarkVM.Hidden = true;
            }

            foreach (LayerVM lVM in this.JointDataVM.LayerVMs)
            {
                // ToList is needed because ForEach is a List method and is not available on a
                // plain enumerable.
                lVM.ParameterVMs.ToList().ForEach(pVM => { pVM.Hide(unhide); });
                lVM.ParameterGroupVMs.ToList().ForEach(pGVM => { pGVM.ParameterVMs.ToList().ForEach(pVM => { pVM.Hide(unhide); }); });
                // A layer without a selected welding process is skipped for this part.
                if (lVM.WeldingProcessVM != null)
                {
                    lVM.WeldingProcessVM.ParameterVMs.ToList().ForEach(pVM => { pVM.Hide(unhide); });
                    foreach (ParameterGroupVM pGVM in lVM.WeldingProcessVM.ParameterGroupVMs)
                    {
                        pGVM.ParameterVMs.ToList().ForEach(pVM => { pVM.Hide(unhide); });
                    }
                }
            }
        }
        #endregion //ViewModel

        #endregion //Properties

        #region Commands

        public ICommand AddNewLayerCmd
        {
            get
            {
                // Created on first access and then cached. Passing null as the template asks
                // AddNewLayer for a new layer, whereas duplication passes an existing one.
                if (_addNewLayerCmd == null)
                    _addNewLayerCmd =
                        new RelayCommand<object>((param) => { WpsDocumentLogic.AddNewLayer(this.WpsDocument, null); });
                return _addNewLayerCmd;
            }
        }
        private RelayCommand<object> _addNewLayerCmd;

        public ICommand DuplicateLayerCmd
        {
            get
            {
                if (_duplicateLayerCmd == null)
                    _duplicateLayerCmd =
                        new RelayCommand<LayerVM>((LayerVM param) => { WpsDocumentLogic.AddNewLayer(this.WpsDocument, param.Layer); });
                return _duplicateLayerCmd;
            }
        }
        private RelayCommand<LayerVM> _duplicateLayerCmd;

        public ICommand RemoveLayerCmd
        {
            get
            {
                if (_removeLayerCmd == null)
                    _removeLayerCmd =
                        new RelayCommand<LayerVM>((LayerVM param) =>
                            {
                                WpsDocumentLogic.RemoveLayer(this.WpsDocument, param.Layer);
                                // Marked dirty only after RemoveLayer returns, so a throwing
                                // removal leaves the flag unchanged.
                                Dirty = true;
                            });
                return _removeLayerCmd;
            }
        }
        private RelayCommand<LayerVM> _removeLayerCmd;

        // For electrodes
        public ICommand AddNewElectrodeCmd
        {
            get
            {
                if (_addNewElectrodeCmd == null)
                    _addNewElectrodeCmd =
                        new RelayCommand<LayerVM>((LayerVM param) =>
                        {
                            // The order is: change the model, mark it dirty, then rebuild if a
                            // builder exists. An exception from any of these steps goes to the
                            // catch block.
                            try
                            {
                                WpsDocumentLogic.AddNewElectrode(param.Layer);
                                Dirty = true;
                                if (wpsDocumentBuilder != null)
                                {
                                    wpsDocumentBuilder.BuildDocument();
                                }
                            }
                            catch (Exception)
                            {
                                ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                                // Environment.Exit ends the process at once with code 1. Nothing
                                // in this code saves the document first.
                                System.Environment.Exit(1);
                            }
                        });
                return _addNewElectrodeCmd;
            }
        }
        private RelayCommand<LayerVM> _addNewElectrodeCmd;

        public ICommand RemoveLastElectrodeCmd
        {
            get
            {
                if (_removeLastElectrodeCmd == null)
                    _removeLastElectrodeCmd =
                        new RelayCommand<LayerVM>((LayerVM param) =>
                        {
                            try
                            {
                                // Follows the same sequence as AddNewElectrodeCmd, but removes
                                // instead of adding.
                                WpsDocumentLogic.RemoveLastElectrode(param.Layer);
                                Dirty = true;
                                if (wpsDocumentBuilder != null)
                                {
                                    wpsDocumentBuilder.BuildDocument();
                                }
                            }
                            catch (Exception)
                            {
                                ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                                System.Environment.Exit(1);
                            }
                        });
                return _removeLastElectrodeCmd;
            }
        }
        private RelayCommand<LayerVM> _removeLastElectrodeCmd;

        public ICommand UpdateLayoutCmd
        {
            get
            {
                if (_updateLayoutCmd == null)
                    _updateLayoutCmd =
                        new RelayCommand<LayerVM>((LayerVM param) =>
                        {
                            try
                            {
                                if (wpsDocumentBuilder != null)
                                {
                                    wpsDocumentBuilder.BuildDocument();
                                }
                            }
                            catch (Exception)
                            {
                                ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                                System.Environment.Exit(1);
                            }
                        });
                return _updateLayoutCmd;
            }
        }
        private RelayCommand<LayerVM> _updateLayoutCmd;

        /// <summary>
        /// Kept only in the document's display settings, with no backing field here. On a change,
        /// only the first layer refreshes its welding process, and with no layers nothing
        /// refreshes. No rebuild follows.
        /// </summary>
        public bool IsDisplayProcessAsNumber
        {
            get
            {
                return WpsDocument.DocumentSettings.Display.ProcessAsNumber;
            }
            set
            {
                if (WpsDocument.DocumentSettings.Display.ProcessAsNumber != value)
                {
                    WpsDocument.DocumentSettings.Display.ProcessAsNumber = value;
                    var firstLayerVM = JointDataVM.LayerVMs.FirstOrDefault();
                    if (firstLayerVM != null)
                        firstLayerVM.UpdateWeldDataWeldingProcess();
                    OnPropertyChanged("IsDisplayProcessAsNumber");
                }
            }
        }

        public bool IsDisplayHeatTreatmentTable
        {
            get
            {
                return WpsDocument.DocumentSettings.Display.ShowHeatTreatmentTable;
            }
            set
            {
                if (WpsDocument.DocumentSettings.Display.ShowHeatTreatmentTable != value)
                {
                    // The setting is stored before the parameters are hidden or shown and before
                    // the rebuild. The notification is raised after both have run.
                    WpsDocument.DocumentSettings.Display.ShowHeatTreatmentTable = value;

                    try
                    {
                        // Passing the new value means true shows the heat-treatment parameters and
                        // false passes false to each Hide call.
                        HideOrDisplayHeatTreatment(value);
                        if (wpsDocumentBuilder != null)
                        {
                            wpsDocumentBuilder.BuildDocument();
                        }
                    }
                    catch (Exception)
                    {
                        ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                        System.Environment.Exit(1);
                    }

                    OnPropertyChanged("IsDisplayHeatTreatmentTable");
                }
            }
        }

        public bool IsDisplayEmptyFields
        {
            get
            {
                return _isDisplayEmptyFields;
            }
            set
            {
                if (_isDisplayEmptyFields != value)
                {
                    // The field is updated before the hide and rebuild steps, so the getter
                    // already returns the new value while they run.
                    _isDisplayEmptyFields = value;
                    try
                    {
                        HideOrDisplayEmptyParameters(value);
                        if (wpsDocumentBuilder != null)
                        {
                            wpsDocumentBuilder.BuildDocument();
                        }
                    }
                    catch (Exception)
                    {
                        ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                        System.Environment.Exit(1);
                    }

                    OnPropertyChanged("IsDisplayEmptyFields");
                }
            }
        }
        private bool _isDisplayEmptyFields;

        /// <summary>
        /// Forces empty fields to be shown. If the flag is already true, the setter does nothing,
        /// so there is no hide pass and no rebuild.
        /// </summary>
        public void OnSelectedProcessChanged()
        {
            IsDisplayEmptyFields = true;
        }
        #endregion //Commands

        #region Helpers
        /// <summary>
        /// Applies the flag only to the heat-treatment section's direct parameters.
        /// </summary>
        private void HideOrDisplayHeatTreatment(bool unhide)
        {
            HeatTreatmentDataVM.ParameterVMs.ToList().ForEach(pVM => { pVM.Hide(unhide); });
        }
        #endregion //Helpers
    }
}
