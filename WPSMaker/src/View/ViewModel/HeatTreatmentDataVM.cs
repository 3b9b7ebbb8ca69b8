/*
 * Exposes the heat-treatment parameters for binding; the collection is built once and raises no
 * change events of its own.
 */
using System.Collections.ObjectModel;
using WPSCommon.Util;
using WPSMaker.Util;

namespace WPSMaker.View.ViewModel
{
    public class HeatTreatmentDataVM
    {
        WpsDocumentVM wpsDocumentVM;
        WPSMaker.Domain.HeatTreatmentData heatTreatment;

        public ObservableCollection<ParameterVM> ParameterVMs;

        public HeatTreatmentDataVM(WPSMaker.Domain.HeatTreatmentData heatTreatment, WpsDocumentVM wpsDocumentVM)
        {
            this.wpsDocumentVM = wpsDocumentVM;
            this.heatTreatment = heatTreatment;
            this.ParameterVMs = new ObservableCollection<ParameterVM>();
            // One ParameterVM per domain parameter, in order, with no layer.
            heatTreatment.Parameters.ForEach(e => this.ParameterVMs.Add(new ParameterVM(e, wpsDocumentVM, null)));
        }
    }
}
