/*
 * Wraps each thermal efficiency entry of a ThermalEfficiencySettings in a ParameterVM for display.
 * Every wrapper shares the given document actions. The collection is built once, in the
 * constructor, and is not kept in step with later changes to the settings list.
 */
using System.Collections.ObjectModel;
using WPSMaker.Domain;

namespace WPSMaker.ViewModel
{
    using WPSMaker.Domain.Interface;

    public class ThermalEfficiencySettingsVM
    {
        public ObservableCollection<ParameterVM> ParameterVMs;
        private ThermalEfficiencySettings thermalEfficiencyData;

        private IWpsDocumentActions wpsDocActions;

        public ThermalEfficiencySettingsVM(ThermalEfficiencySettings thermalEfficiencyData, IWpsDocumentActions wpsDocActions)
        {
            this.wpsDocActions = wpsDocActions;
            this.thermalEfficiencyData = thermalEfficiencyData;
            ParameterVMs = new ObservableCollection<ParameterVM>();
            thermalEfficiencyData.ThermalEfficiencies.ForEach(pg =>
                {
                    ParameterVMs.Add(new ParameterVM(pg, wpsDocActions));
                });
        }
    }
}
