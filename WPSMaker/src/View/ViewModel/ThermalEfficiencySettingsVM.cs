/*
 * Wraps ThermalEfficiencySettings for the view by building one ParameterVM for each entry of
 * ThermalEfficiencies, in list order, passing the given document view model (which may be null)
 * and a null third argument. The collection is built once in the constructor and does not follow
 * later changes to the list.
 */
using System.Collections.ObjectModel;
using WPSCommon.Util;
using WPSMaker.Domain;

namespace WPSMaker.View.ViewModel
{
    public class ThermalEfficiencySettingsVM
    {
        private WpsDocumentVM wpsDocumentVM;
        private ThermalEfficiencySettings thermalEfficiencyData;

        public ObservableCollection<ParameterVM> ParameterVMs;
        
        public ThermalEfficiencySettingsVM(ThermalEfficiencySettings thermalEfficiencyData, WpsDocumentVM wpsDocumentVM = null)
        {
            this.thermalEfficiencyData = thermalEfficiencyData;
            this.wpsDocumentVM = wpsDocumentVM;

            ParameterVMs = new ObservableCollection<ParameterVM>();

            thermalEfficiencyData.ThermalEfficiencies.ForEach(pg => ParameterVMs.Add(new ParameterVM(pg, wpsDocumentVM, null)));
        }
    }
}
