/*
 * Presents one welding process: its metadata, its parameters and parameter groups. It keeps the
 * group view models in step with the model's ParameterGroups collection and reruns the process's
 * heat input calculation with the thermal efficiency settings when electrical parameters change.
 * The constructor builds the view models before registering handlers, because the handlers walk
 * the groups it created.
 */
namespace WPSMaker.ViewModel
{
    using System.Collections.ObjectModel;
    using System.Linq;

    using WPSCommon.Util.Localization;

    using WPSMaker.Domain;
    using WPSMaker.Domain.Interface;
    using WPSMaker.Util;

    public class WeldingProcessVM
    {
        private ThermalEfficiencySettings thermalEfficiencySettings;

        private WeldingProcess weldingProcess;

        private IWpsDocumentActions wpsDocActions;

        public WeldingProcessVM(WeldingProcess weldingProcess, ThermalEfficiencySettings thermalEfficiencySettings, IWpsDocumentActions wpsDocActions)
        {
            this.wpsDocActions = wpsDocActions;
            this.weldingProcess = weldingProcess;
            this.thermalEfficiencySettings = thermalEfficiencySettings;

            InitComponents();
            RegisterEventHandler();
        }

        public string Label
        {
            get
            {
                // The raw metadata Name is the localization key; Label is its localized text.
                return DocumentLocalizer.Instance.Localize(this.Name);
            }
        }

        public string Name
        {
            get
            {
                return this.weldingProcess.Metadata.Name;
            }
        }

        public string Number
        {
            get
            {
                return this.weldingProcess.Metadata.Number;
            }
        }

        public ObservableCollection<ParameterGroupVM> ParameterGroupVMs { get; private set; }

        public ObservableCollection<ParameterVM> ParameterVMs { get; private set; }

        public string ShortName
        {
            get
            {
                return DocumentLocalizer.Instance.Localize(this.weldingProcess.Metadata.ShortName);
            }
        }

        /// <summary>
        /// Delegates to the model, passing the thermal efficiency settings held since construction.
        /// </summary>
        public void UpdateHeatInputCalculation()
        {
            this.weldingProcess.UpdateHeatInputCalculation(this.thermalEfficiencySettings);
        }

        private void InitComponents()
        {
            this.ParameterVMs = new ObservableCollection<ParameterVM>();
            this.weldingProcess.Parameters.ForEach(e =>
                {
                    this.ParameterVMs.Add(new ParameterVM(e, this.wpsDocActions));
                });

            this.ParameterGroupVMs = new ObservableCollection<ParameterGroupVM>();
            // ToList takes a snapshot so the ForEach list helper can be used on the observable
            // collection.
            this.weldingProcess.ParameterGroups.ToList().ForEach(e =>
                {
                    this.ParameterGroupVMs.Add(new ParameterGroupVM(e, this.wpsDocActions));
                });
        }

        /// <summary>
        /// Subscribes every parameter in the groups named ElectricalParameters and
        /// ManualElectricalParameters. Any property change, not only Value, triggers a
        /// recalculation.
        /// </summary>
        private void RegisterElectricalParametersEventHandler()
        {
            var electricalParameters = ModelTreeHelper.FindAllParameterGroupVMsByName("ElectricalParameters", this.ParameterGroupVMs);
            var manualElectricalParameters = ModelTreeHelper.FindAllParameterGroupVMsByName("ManualElectricalParameters", this.ParameterGroupVMs);
            foreach (var electricalParameter in electricalParameters)
            {
                foreach (ParameterVM parameter in electricalParameter.ParameterVMs)
                {
                    parameter.PropertyChanged += (s, e) =>
                        {
                            this.UpdateHeatInputCalculation();
                        };
                }
            }

            foreach (var parameterGroup in manualElectricalParameters)
            {
                foreach (ParameterVM parameter in parameterGroup.ParameterVMs)
                {
                    parameter.PropertyChanged += (s, e) =>
                        {
                            this.UpdateHeatInputCalculation();
                        };
                }
            }

            // Groups added later get their parameters subscribed whatever their name. Adding a
            // group does not recalculate by itself; recalculation waits until one of its
            // parameters changes.
            this.ParameterGroupVMs.CollectionChanged += (s, e) =>
                {
                    if (e.NewItems == null)
                        return;
                    foreach (object o in e.NewItems)
                    {
                        foreach (ParameterVM parameter in ((ParameterGroupVM)o).ParameterVMs)
                        {
                            parameter.PropertyChanged += (i, f) =>
                                {
                                    this.UpdateHeatInputCalculation();
                                };
                        }
                    }
                };
        }

        private void RegisterEventHandler()
        {
            // Mirrors model changes: each added group gets a new view model at the model's
            // NewStartingIndex. A removed group's view model is found through EqualsModel and
            // removed.
            this.weldingProcess.ParameterGroups.CollectionChanged += (s, e) =>
               {
                   if (e.NewItems != null)
                   {
                       foreach (ParameterGroup pg in e.NewItems)
                       {
                           this.ParameterGroupVMs.Insert(e.NewStartingIndex, new ParameterGroupVM(pg, this.wpsDocActions));
                       }
                   }

                   if (e.OldItems != null)
                   {
                       foreach (ParameterGroup pg in e.OldItems)
                       {
                           this.ParameterGroupVMs.Remove(this.ParameterGroupVMs.FirstOrDefault(i => i.EqualsModel(pg)));
                       }
                       // A removed electrode no longer counts in the heat input.
                       this.UpdateHeatInputCalculation();
                   }
               };
            // Registered after the model-collection handler, so insertions made by that handler
            // reach the CollectionChanged handler attached here.
            this.RegisterElectricalParametersEventHandler();
        }
    }
}
