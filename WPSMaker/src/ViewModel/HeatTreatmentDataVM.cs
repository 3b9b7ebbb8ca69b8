/*
 * Wraps HeatTreatmentData by building one ParameterVM per model parameter at construction. Unlike
 * the other data view models it has no base class and raises no change notifications.
 */
using System.Collections.ObjectModel;
using WPSMaker.Domain;
using WPSMaker.Domain.Interface;

namespace WPSMaker.ViewModel
{
    public class HeatTreatmentDataVM
    {
        HeatTreatmentData heatTreatment;

        public HeatTreatmentDataVM(HeatTreatmentData heatTreatment, IWpsDocumentActions wpsDocActions)
        {
            this.heatTreatment = heatTreatment;
            ParameterVMs = new ObservableCollection<ParameterVM>();
            heatTreatment.Parameters.ForEach(e => ParameterVMs.Add(new ParameterVM(e, wpsDocActions)));
        }

        public ObservableCollection<ParameterVM> ParameterVMs;
    }
}
