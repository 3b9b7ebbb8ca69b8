/*
 * Wraps one domain WPS document in child viewmodels for its head, weld, joint, heat-treatment,
 * foot, style and thermal-efficiency sections, and exposes document-wide display settings and
 * commands to the view. The constructor picks the document language, builds the child viewmodels
 * from the same document object, and then subscribes to document events. InitComponents runs again
 * on each language switch and replaces all of the children. Display-setting properties write
 * straight into the document's settings, adjust parameter visibility or the welding-process
 * summary, and ask the document to rebuild. Layer and electrode commands pass the selected layer's
 * domain object to WpsDocumentLogic.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Input;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using WPSCommon.View.Dialogs;
using WPSMaker.Domain;
using WPSMaker.Logic;
using WPSMaker.Model;
using WPSMaker.View.Dialogs;
using WPSMaker.View.Styling.StyleInstruction;
using WPSMaker.Util;

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// ViewModel that represents a whole WPS document.
    /// The most of the functionality of WPS Maker is accessible
    /// from functions offered by the documents viewmodel.
    /// </summary>
    public class WpsDocumentVM : ViewModelBase
    {
        #region fields

        /// <summary>
        /// Filled from the localizer's language list in the constructor; the document language is
        /// applied only if it appears in this list.
        /// </summary>
        private ObservableCollection<String> _availableLanguages;

        private String _filePath;

        private FootDataVM _footDataVM;

        private HeadDataVM _headDataVM;

        private HeatTreatmentDataVM _heatTreatmentDataVM;

        private String _initialLanguage;

        private JointDataVM _jointDataVM;

        private StyleSettingsVM _styleSettingsVM;

        private ThermalEfficiencySettingsVM _thermalEfficiencySettingsVM;

        private Boolean _wasSaved;

        private WeldDataVM _weldDataVM;

        /// <summary>
        /// Owner window viewmodel; its title is refreshed whenever FilePath or the dirty state
        /// changes, so it must be set before either happens.
        /// </summary>
        private MainWindowVM mainWindowVM;

        /// <summary>
        /// The domain document that every child viewmodel, setting property and command of this
        /// class reads and writes.
        /// </summary>
        private WPSMaker.Domain.WpsDocument wpsDocument;

        #endregion fields

        #region constructor

        /// <summary>
        /// inits the viewmodel based on the given <see cref="WpsDocument"/> wpsDocument
        /// and <see cref="MainWindowVM"/> mainWindowVm
        /// </summary>
        public WpsDocumentVM(WpsDocument wpsDocument, MainWindowVM mainWindowVm)
        {
            this.wpsDocument = wpsDocument;
            mainWindowVM = mainWindowVm;

            AvailableLanguages = new ObservableCollection<String>(LocalizerBase.GetAvailableLanguages());

            // IndexOf returns -1 when the document's language is not in the list. InitialLanguage
            // then stays null and the shared DocumentLocalizer keeps its current language. When a
            // match is found, the localizer is switched before InitComponents, the same order
            // SelectLanguageCmd uses.
            Int32 languageIndex = AvailableLanguages.IndexOf(wpsDocument.Language);
            if (languageIndex != -1)
            {
                InitialLanguage = AvailableLanguages[languageIndex];
                DocumentLocalizer.Instance.SetLanguage(wpsDocument.Language);
            }

            // Children are built before the handlers are attached. Document changes made during
            // this first build, including the closing ResetDirty, therefore do not yet raise Dirty
            // or retitle the window.
            InitComponents();
            RegisterEventHandler();
        }

        #endregion constructor

        #region properties

        public ObservableCollection<String> AvailableLanguages
        {
            get
            {
                return _availableLanguages;
            }

            set
            {
                if (_availableLanguages != value)
                {
                    _availableLanguages = value;
                    RaisePropertyChanged("AvailableLanguages");
                }
            }
        }

        /// <summary>
        /// returns a <see cref="Boolean"/> value specifying whether the wps document was changed or not
        /// </summary>
        public Boolean Dirty
        {
            // Read straight from the document on each access; the view learns of changes only
            // through the DirtyChanged handler in RegisterEventHandler, which raises "Dirty".
            get { return wpsDocument.IsDirty; }
        }

        /// <summary>
        /// returns the complete path to the wps document file
        /// </summary>
        public String FilePath
        {
            get
            {
                return _filePath;
            }
            set
            {
                if (_filePath != value)
                {
                    _filePath = value;
                    this.RaisePropertyChanged("FilePath");
                    // Runs only when the path actually changes, so assigning the same path again
                    // does not retitle the window.
                    mainWindowVM.SetWindowTitle();
                }
            }
        }

        /// <summary>
        /// gets a <see cref="FootDataVM"/> viewmodel object
        /// </summary>
        public FootDataVM FootDataVM
        {
            get
            {
                return _footDataVM;
            }
            set
            {
                if (_footDataVM != value)
                {
                    _footDataVM = value;
                    RaisePropertyChanged("FootDataVM");
                }
            }
        }

        /// <summary>
        /// gets a <see cref="HeadDataVM"/> viewmodel object
        /// </summary>
        public HeadDataVM HeadDataVM
        {
            get
            {
                return _headDataVM;
            }

            set
            {
                if (_headDataVM != value)
                {
                    _headDataVM = value;
                    RaisePropertyChanged("HeadDataVM");
                }
            }
        }

        /// <summary>
        /// gets a <see cref="HeatTreatmentDataVM"/> viewmodel object
        /// </summary>
        public HeatTreatmentDataVM HeatTreatmentDataVM
        {
            get
            {
                return _heatTreatmentDataVM;
            }

            set
            {
                if (_heatTreatmentDataVM != value)
                {
                    _heatTreatmentDataVM = value;
                    RaisePropertyChanged("HeatTreatmentDataVM");
                }
            }
        }

        public String InitialLanguage
        {
            get
            {
                return _initialLanguage;
            }

            set
            {
                if (_initialLanguage != value)
                {
                    _initialLanguage = value;
                    RaisePropertyChanged("InitialLanguage");
                }
            }
        }

        /// <summary>
        /// gets a <see cref="JointDataVM"/> viewmodel object
        /// </summary>
        public JointDataVM JointDataVM
        {
            get
            {
                return _jointDataVM;
            }

            set
            {
                if (_jointDataVM != value)
                {
                    _jointDataVM = value;
                    RaisePropertyChanged("JointDataVM");
                }
            }
        }

        /// <summary>
        /// gets a <see cref="StyleSettingsVM"/> viewmodel object
        /// </summary>
        public StyleSettingsVM StyleSettingsVM
        {
            get
            {
                return _styleSettingsVM;
            }

            set
            {
                if (_styleSettingsVM != value)
                {
                    _styleSettingsVM = value;
                    RaisePropertyChanged("StyleSettingsVM");
                }
            }
        }

        /// <summary>
        /// gets the StyleSheet which should be applied to this document
        /// </summary>
        public Dictionary<string, List<StyleInstruction>> StyleSheet { get; private set; }

        /// <summary>
        ///gets a <see cref="ThermalEfficiencySettingsVM"/> viewmodel object
        /// </summary>
        public ThermalEfficiencySettingsVM ThermalEfficiencySettingsVM
        {
            get
            {
                return _thermalEfficiencySettingsVM;
            }
            set
            {
                // There is no equality check here, so every assignment, even of the same instance,
                // raises the notification.
                _thermalEfficiencySettingsVM = value;
                RaisePropertyChanged("ThermalEfficiencySettingsVM");
            }
        }

        /// <summary>
        /// returns a <see cref="Boolean"/> value specifying whether the wps has been already saved or not
        /// </summary>
        public Boolean WasSaved
        {
            get { return _wasSaved; }
            set
            {
                if (_wasSaved != value)
                {
                    _wasSaved = value;
                    RaisePropertyChanged("WasSaved");
                }
            }
        }

        /// <summary>
        /// gets a <see cref="WeldDataVM"/> viewmodel object
        /// </summary>
        public WeldDataVM WeldDataVM
        {
            get
            {
                return _weldDataVM;
            }

            set
            {
                if (_weldDataVM != value)
                {
                    _weldDataVM = value;
                    RaisePropertyChanged("WeldDataVM");
                }
            }
        }

        #endregion properties

        #region methods

        /// <summary>
        ///Generates the StyleSheet which should be applied to this document
        /// </summary>
        public void GenerateStyleSheet()
        {
            // A new dictionary replaces the old one on each call; anything still holding the
            // previous StyleSheet keeps the stale instance.
            StyleSheet = new Dictionary<string, List<StyleInstruction>>();
            foreach (ParameterGroupVM parameterGroupVM in StyleSettingsVM.ParameterGroupVMs)
            {
                List<StyleInstruction> styleInstructions = new List<StyleInstruction>();
                // Keyed by group name, and Dictionary.Add throws ArgumentException if two groups
                // share a name. The list is added before it is filled; instructions appended below
                // still appear because the dictionary holds the same list object. Example: group
                // "A" with parameters p1 and p2 gives StyleSheet["A"] = [instruction(p1),
                // instruction(p2)], in parameter order.
                StyleSheet.Add(parameterGroupVM.Name, styleInstructions);
                foreach (ParameterVM parameterVm in parameterGroupVM.ParameterVMs)
                {
                    // Each parameter's native name and its first native value, as text, go to the
                    // factory; a null NativeFirstValue throws NullReferenceException on ToString.
                    styleInstructions.Add(StyleInstructionFactory
                    .GetStyleInstruction(parameterVm.NativeName, parameterVm.NativeFirstValue.ToString()));
                }
            }
        }

        /// <summary>
        /// Hide Or Display all emtpy fields which are br, opt optional or multilined
        /// </summary>
        /// <param name="unhide">Default: False (hide empty parameters)</param>
        public void HideOrDisplayEmptyParameters(Boolean unhide)
        {
            // With unhide true the remark is always shown. With unhide false it is hidden only
            // when its rich text length is 0 or less; a non-empty remark keeps its current Hidden
            // state.
            if (unhide)
            {
                JointDataVM.RemarkVM.Hidden = false;
            }
            else
            {
                if (JointDataVM.RemarkVM.RichTextLength <= 0)
                {
                    JointDataVM.RemarkVM.Hidden = true;
                }
            }

            foreach (LayerVM layerVM in JointDataVM.LayerVMs)
            {
                // ToList snapshots each collection before ForEach runs, and the unhide flag is
                // forwarded unchanged to each parameter's Hide.
                layerVM.ParameterVMs.ToList().ForEach(pVM => pVM.Hide(unhide));

                layerVM.ParameterGroupVMs.ToList().ForEach(pGVM => pGVM.ParameterVMs.ToList().ForEach(pVM => pVM.Hide(unhide)));

                // Only layers with a welding process have process-specific parameters; layers
                // without one contribute just their own parameters and groups.
                if (layerVM.WeldingProcessVM != null)
                {
                    layerVM.WeldingProcessVM.ParameterVMs.ToList().ForEach(pVM => pVM.Hide(unhide));

                    foreach (ParameterGroupVM pGVM in layerVM.WeldingProcessVM.ParameterGroupVMs)
                    {
                        pGVM.ParameterVMs.ToList().ForEach(pVM => pVM.Hide(unhide));
                    }
                }
            }
        }

        /// <summary>
        /// updates the welding process summery in the vm classes
        /// like <see cref="WeldDataVM"/> and in the core class <see cref="WpsDocument"/>
        /// </summary>
        public void UpdateWeldDataWeldingProcess()
        {
            // Read once, so every layer in this pass uses the same format.
            Boolean displayProcessAsNumber = wpsDocument.DocumentSettings.Display.ProcessAsNumber;
            String weldingProcessString = "";

            // Holds distinct entries in order of first appearance across layers. Example: layers
            // with short names A, B, A give the list [A, B] and the summary "A, B". If no layer
            // has a process, the summary is the empty string.
            List<String> weldingProcessList = new List<String>();
            foreach (LayerVM layerVM in JointDataVM.LayerVMs)
            {
                if (layerVM.WeldingProcessVM != null)
                {
                    if (displayProcessAsNumber) //first try: display as number
                    {
                        if (!weldingProcessList.Contains(layerVM.WeldingProcessVM.Number))
                        {
                            weldingProcessList.Add(layerVM.WeldingProcessVM.Number.ToString());
                        }
                    }
                    else //second try: display as name
                    {
                        if (!weldingProcessList.Contains(layerVM.WeldingProcessVM.ShortName))
                        {
                            weldingProcessList.Add(layerVM.WeldingProcessVM.ShortName);
                        }
                    }
                }
            }

            foreach (String process in weldingProcessList)
            {
                // The separator is prepended to every entry but the first, so no leading or
                // trailing comma appears.
                if (weldingProcessString.Length != 0)
                {
                    weldingProcessString += ", ";
                }
                weldingProcessString += process;
            }


            // update summary welding process
            ModelTreeHelper.GetParameterForName("WeldingProcess", wpsDocument.WeldData.Parameters).Value = weldingProcessString;
        }

        #region private

        /// <summary>
        /// Shows or hides only the heat-treatment parameters by passing the flag to each Hide;
        /// called from IsDisplayHeatTreatmentTable.
        /// </summary>
        private void HideOrDisplayHeatTreatment(Boolean unhide)
        {
            HeatTreatmentDataVM.ParameterVMs.ToList().ForEach(pVM => pVM.Hide(unhide));
        }

        private void InitComponents()
        {
            // The same thermal-efficiency table object is given to both
            // ThermalEfficiencySettingsVM and JointDataVM, so both work on one shared instance.
            ThermalEfficiencySettings thermeTable = wpsDocument.ThermalEfficiencySettings;

            StyleSettingsVM = new StyleSettingsVM(wpsDocument.StyleSettings, wpsDocument);
            ThermalEfficiencySettingsVM = new ThermalEfficiencySettingsVM(thermeTable, wpsDocument);
            HeadDataVM = new HeadDataVM(wpsDocument.HeadData, wpsDocument);

            WeldDataVM = new WeldDataVM(wpsDocument.WeldData, wpsDocument);

            JointDataVM = new JointDataVM(wpsDocument.JointData, thermeTable, wpsDocument);

            HeatTreatmentDataVM = new HeatTreatmentDataVM(wpsDocument.HeatTreatmentData, wpsDocument);

            FootDataVM = new FootDataVM(wpsDocument.FootData, wpsDocument);

            // Order matters: JointDataVM must exist before this call reads its layers, and
            // StyleSettingsVM must exist before GenerateStyleSheet reads its groups.
            UpdateWeldDataWeldingProcess();

            GenerateStyleSheet();

            // Cleared last, so writes made by the steps above, such as the welding-process
            // summary, do not leave the document marked as changed. This also applies after a
            // language switch.
            wpsDocument.ResetDirty();
        }

        private void RegisterEventHandler()
        {
            // These lambdas are never detached; they stay subscribed for as long as the document
            // holds its event handlers.
            wpsDocument.DirtyChanged += (s, e) =>
            {
                RaisePropertyChanged("Dirty");
                mainWindowVM.SetWindowTitle();
            };

            // Order: the weld-data summary is refreshed first. Next, OnSelectedProcessChanged
            // forces empty fields visible, which rebuilds the document only if they were hidden.
            // Last, the view is told to re-read the two JointDataVM properties named below.
            wpsDocument.SelectedProcessChanged += (s, e) =>
            {
                //When switching between TIG and MAG, updates the welding process in weld data
                UpdateWeldDataWeldingProcess();
                OnSelectedProcessChanged();

                JointDataVM.RaisePropertyChanged("IsHasLayerProcess123");
                JointDataVM.RaisePropertyChanged("LayerVMsWithProcess123");
            };
        }

        #endregion private

        #endregion methods

        #region commands

        #region addNewElectrodeCmd

        RelayCommand<LayerVM> _addNewElectrodeCmd;

        public ICommand AddNewElectrodeCmd
        {
            get
            {
                if (_addNewElectrodeCmd == null)
                {
                    // Created on first access and cached in the field afterwards.
                    _addNewElectrodeCmd = new RelayCommand<LayerVM>(param =>
                    {
                        try
                        {
                            // Any exception, including a NullReferenceException from a null
                            // parameter, shows the error message and ends the process with exit
                            // code 1 via Environment.Exit, without saving.
                            WpsDocumentLogic.AddNewElectrode(param.Layer, wpsDocument);
                        }
                        catch (Exception)
                        {
                            ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                            Environment.Exit(1);
                        }
                    });
                }
                return _addNewElectrodeCmd;
            }
        }

        #endregion addNewElectrodeCmd

        #region addNewLayerCmd

        RelayCommand<object> _addNewLayerCmd;

        public System.Windows.Input.ICommand AddNewLayerCmd
        {
            get
            {
                if (_addNewLayerCmd == null)
                {
                    _addNewLayerCmd = new RelayCommand<object>(param =>
                    {
                        // Passes null where DuplicateLayerCmd passes the selected layer's domain
                        // object. There is no exception handling, so anything thrown here
                        // propagates out of Execute.
                        WpsDocumentLogic.AddNewLayer(wpsDocument, wpsDocument, null);
                    });
                }
                return _addNewLayerCmd;
            }
        }

        #endregion addNewLayerCmd

        #region duplicateLayerCmd

        RelayCommand<LayerVM> _duplicateLayerCmd;

        public ICommand DuplicateLayerCmd
        {
            get
            {
                if (_duplicateLayerCmd == null)
                {
                    _duplicateLayerCmd = new RelayCommand<LayerVM>(param =>
                    {
                        // The parameter must be non-null; with no exception handling, a null layer
                        // raises NullReferenceException to the caller.
                        WpsDocumentLogic.AddNewLayer(wpsDocument, wpsDocument, param.Layer);
                    });
                }
                return _duplicateLayerCmd;
            }
        }

        #endregion duplicateLayerCmd

        /// <summary>
        /// gets a <see cref="Boolean"/> specifying if the heat treatment table should be visible on the wps or not
        /// </summary>
        public Boolean IsDisplayHeatTreatmentTable
        {
            get
            {
                return wpsDocument.DocumentSettings.Display.ShowHeatTreatmentTable;
            }

            set
            {
                // Guarded so that assigning the current value neither changes visibility nor
                // rebuilds.
                if (wpsDocument.DocumentSettings.Display.ShowHeatTreatmentTable != value)
                {
                    wpsDocument.DocumentSettings.Display.ShowHeatTreatmentTable = value;
                    // The new value is passed as the unhide flag, and the rebuild follows so the
                    // document is rebuilt after visibility has changed.
                    HideOrDisplayHeatTreatment(value);
                    wpsDocument.Rebuild();
                    RaisePropertyChanged("IsDisplayHeatTreatmentTable");
                }
            }
        }

        /// <summary>
        /// Gets or sets a <see cref="Boolean"/> which specifies if the welding process
        /// should be displayed as number instead of its short name
        /// </summary>
        public Boolean IsDisplayProcessAsNumber
        {
            get
            {
                return wpsDocument.DocumentSettings.Display.ProcessAsNumber;
            }

            set
            {
                if (wpsDocument.DocumentSettings.Display.ProcessAsNumber != value)
                {
                    // Stored before UpdateWeldDataWeldingProcess because that method reads this
                    // setting to choose numbers or short names. No rebuild is requested here.
                    wpsDocument.DocumentSettings.Display.ProcessAsNumber = value;

                    //Update Weldingprocess
                    UpdateWeldDataWeldingProcess();

                    RaisePropertyChanged("IsDisplayProcessAsNumber");
                }
            }
        }

        #region removeLastElectrodeCmd

        RelayCommand<LayerVM> _removeLastElectrodeCmd;

        public ICommand RemoveLastElectrodeCmd
        {
            get
            {
                if (_removeLastElectrodeCmd == null)
                {
                    _removeLastElectrodeCmd = new RelayCommand<LayerVM>(param =>
                    {
                        try
                        {
                            // Handled like AddNewElectrodeCmd: any failure, including a null
                            // parameter, shows the message and exits the process with code 1.
                            WpsDocumentLogic.RemoveLastElectrode(param.Layer, wpsDocument);
                        }
                        catch (Exception)
                        {
                            ErrorHandling.DisplayErrorMessage("Sorry, an internal problem was detected. Check your installation of WPS Maker. To prevent further errors, WPS Maker is closing now.", null, false);
                            Environment.Exit(1);
                        }
                    });
                }
                return _removeLastElectrodeCmd;
            }
        }

        #endregion removeLastElectrodeCmd

        #region removeLayerCmd

        RelayCommand<LayerVM> _removeLayerCmd;

        public ICommand RemoveLayerCmd
        {
            get
            {
                if (_removeLayerCmd == null)
                {
                    _removeLayerCmd = new RelayCommand<LayerVM>(param =>
                    {
                        // No exception handling; anything thrown by RemoveLayer, or by a null
                        // parameter, propagates out of Execute.
                        WpsDocumentLogic.RemoveLayer(wpsDocument, param.Layer, wpsDocument);
                    });
                }
                return _removeLayerCmd;
            }
        }

        #endregion removeLayerCmd

        #region selectLanguageCmd

        RelayCommand<String> _selectLanguageCmd;

        public ICommand SelectLanguageCmd
        {
            get
            {
                // The result of GetRelayCommand is also assigned back to the field.
                return _selectLanguageCmd = GetRelayCommand<String>(ref _selectLanguageCmd, param =>
                {
                    // Acts only on a real change of language. The localizer is switched before
                    // InitComponents, which replaces every child viewmodel, regenerates StyleSheet
                    // and clears the dirty flag; the document is rebuilt last. InitialLanguage is
                    // not updated.
                    if (wpsDocument.Language != param)
                    {
                        wpsDocument.Language = param;
                        DocumentLocalizer.Instance.SetLanguage(wpsDocument.Language);
                        InitComponents();
                        wpsDocument.Rebuild();
                    }
                }, null);
            }
        }

        #endregion selectLanguageCmd

        /// <summary>
        ///Gets a <see cref="Boolean"/> specifying of the empty fields should be visible on the wps or not
        /// </summary>
        public Boolean ShowEmptyFields
        {
            get
            {
                return wpsDocument.DocumentSettings.Display.ShowEmptyFields;
            }
            set
            {
                //Sets the property and calls a rebuild
                if (wpsDocument.DocumentSettings.Display.ShowEmptyFields != value)
                {
                    // The new value is passed to HideOrDisplayEmptyParameters as its unhide flag,
                    // then the document is rebuilt; the guard above skips both when the value is
                    // unchanged.
                    wpsDocument.DocumentSettings.Display.ShowEmptyFields = value;
                    HideOrDisplayEmptyParameters(value);
                    wpsDocument.Rebuild();

                    RaisePropertyChanged("ShowEmptyFields");
                }
            }
        }

        public void OnSelectedProcessChanged()
        {
            // Goes through the property setter, so it unhides and rebuilds only if empty fields
            // were hidden; when the setting is already true nothing happens.
            ShowEmptyFields = true;
        }


        #endregion commands

    }
}
