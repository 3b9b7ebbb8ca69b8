#region References

using System.Collections.ObjectModel;
using WPSMaker.Domain;
using WPSMaker.View;
using WPSMaker.Util;
using WPSCommon.Util;
using WPSMaker.Domain.Interface;
using WPSMaker.View.Editor;
using WPSMaker.Logic;

#endregion

namespace WPSMaker.ViewModel
{
    /// <summary>
    /// Represents the View Model for a Layer.
    /// </summary>
    public class LayerVM : ViewModelBase<Layer>
    {
        #region Private Variables

        private WeldingProcessVM _weldingProcessVM;
        private Layer layer;
        private ParameterVM passNumber;
        private ThermalEfficiencySettings thermalEfficiencySettings;
        private ParameterVM weavingTypeVM;
        private IWpsDocumentActions wpsDocActions;

        #endregion

        #region Constructors

        /// <summary>
        /// Creates a new instance of LayerVM.
        /// </summary>
        /// <param name="layer">The Layer to present</param>
        /// <param name="thermalEfficiencySettings">The ThermalEfficiencySettings to use</param>
        /// <param name="wpsDocActions">The document actions</param>
        public LayerVM(Layer layer, ThermalEfficiencySettings thermalEfficiencySettings, IWpsDocumentActions wpsDocActions)
            : base(layer)
        {
            this.wpsDocActions = wpsDocActions;
            this.thermalEfficiencySettings = thermalEfficiencySettings;
            this.layer = layer;

            // Must run before RegisterEventHandlers, which subscribes to passNumber and
            // weavingTypeVM; both are set only at the end of InitComponents.
            InitComponents();
            RegisterEventHandlers();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the Layer.
        /// </summary>
        public Layer Layer
        {
            get
            {
                return this.layer;
            }
        }

        /// <summary>
        /// Gets the name of the Layer.
        /// </summary>
        public string Name
        {
            get
            {
                return this.passNumber.Value;
            }
        }

        /// <summary>
        /// Gets the list of ParameterGroupVMs for this Layer.
        /// </summary>
        public ObservableCollection<ParameterGroupVM> ParameterGroupVMs { get; private set; }

        /// <summary>
        /// Gets the list of ParameterVMs for this Layer.
        /// </summary>
        public ObservableCollection<ParameterVM> ParameterVMs { get; private set; }

        /// <summary>
        /// Gets or sets the WeldingProcessVM for this Layer
        /// </summary>
        public WeldingProcessVM WeldingProcessVM
        {
            get { return this._weldingProcessVM; }
            set
            {
                if (this._weldingProcessVM != value)
                {
                    this._weldingProcessVM = value;
                    this.RaisePropertyChanged("WeldingProcessVM");
                }
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Builds the child view models once from the layer's current parameters, process and
        /// groups. Only the groups are rebuilt later, when the weaving type changes.
        /// </summary>
        private void InitComponents()
        {
            this.ParameterVMs = new ObservableCollection<ParameterVM>();
            this.ParameterGroupVMs = new ObservableCollection<ParameterGroupVM>();

            // Parameters
            this.layer.Parameters.ForEach(e =>
            {
                this.ParameterVMs.Add(new ParameterVM(e, wpsDocActions));
            });

            // Welding process
            if (this.layer.WeldingProcess != null)
            {
                // Without a welding process the view model stays null until the layer raises a
                // "WeldingProcess" change.
                this._weldingProcessVM = new WeldingProcessVM(this.layer.WeldingProcess, this.thermalEfficiencySettings, wpsDocActions);
            }

            // Groups
            foreach (var group in this.layer.ParameterGroups)
            {
                this.ParameterGroupVMs.Add(new ParameterGroupVM(group, wpsDocActions));
            }

            // Contains the pass number of this Layer
            this.passNumber = ModelTreeHelper.GetParameterVMForName("TestPassNumber", this.ParameterVMs);

            // Unlike the pass number, the weaving type may be absent, and the handler below is
            // then skipped.
            this.weavingTypeVM = ModelTreeHelper.FindParameterVMForName("WeavingType", this.ParameterVMs);
        }

        private void RegisterEventHandlers()
        {
            // Propagate the event if the welding process changes
            this.layer.PropertyChanged += (s, e) =>
            {
                // Only a welding process replacement is handled here; other layer property changes
                // are ignored.
                if (e.PropertyName == "WeldingProcess")
                {
                    // Goes through the property setter so "WeldingProcessVM" is raised for
                    // bindings before the document is notified.
                    WeldingProcessVM = new WeldingProcessVM(this.layer.WeldingProcess, this.thermalEfficiencySettings, wpsDocActions);
                    wpsDocActions.WeldingProcessChanged();
                }
            };

            // Name reads passNumber.Value, so a changed pass number has to re-raise Name for the
            // UI.
            this.passNumber.ValueChanged += (s, e) =>
            {
                RaisePropertyChanged("Name");
            };

            // There are singleprocesswelding and tandemwelding weaving methods
            // Add or remove singleprocesswelding parameters if weavingtype is changed
            if (this.weavingTypeVM != null)
            {
                this.weavingTypeVM.ValueChanged += (s, e) =>
                {
                    // The domain groups must be updated first, because the group view models below
                    // are rebuilt from layer.ParameterGroups.
                    LayerLogic.UpdateWeavingParameters(this.layer);

                    // Existing group view models wrap the previous groups, so all of them are
                    // replaced instead of merged.
                    this.ParameterGroupVMs.Clear();
                    foreach (var group in this.layer.ParameterGroups)
                    {
                        this.ParameterGroupVMs.Add(new ParameterGroupVM(group, wpsDocActions));
                    }

                    // Runs after the collection is rebuilt so the document is rebuilt from the new
                    // groups.
                    wpsDocActions.Rebuild();
                };
            }
        }

        #endregion
    }
}
