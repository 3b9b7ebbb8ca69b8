/*
 * Wraps the weld data parameters as ParameterVMs and links the two base metal parameters, so that
 * setting either one copies its value into the other while the other is still empty.
 */
using System.Collections.ObjectModel;
using WPSCommon.Util;
using WPSMaker.Domain;
using WPSMaker.Util;

namespace WPSMaker.View.ViewModel
{
    /// <summary>
    /// Weld data model - all weld data sit in one of the characteristic sets
    /// </summary>
    public class WeldDataVM : PropertyChangedBase
    {
        private WpsDocumentVM wpsDocumentVM;
        private WeldData weldData;
        private ParameterVM baseMetal1VM;
        private ParameterVM baseMetal2VM;

        public ObservableCollection<ParameterVM> ParameterVMs;

        
        /// <summary>
        /// Runs on every property change of BaseMetal1, but copies only on a Value change and only
        /// while BaseMetal2 is null or empty, so a value already entered in BaseMetal2 is not
        /// overwritten.
        /// </summary>
        private void ManageBaseMetal1ComfortFilling(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if(e.PropertyName == "Value" && string.IsNullOrEmpty(baseMetal2VM.Value)){
                baseMetal2VM.Value = baseMetal1VM.Value;
            }
        }

        /// <summary>
        /// Mirrors the BaseMetal1 handler. After a non-empty copy into BaseMetal1, BaseMetal2 is no
        /// longer empty, so the BaseMetal1 handler does not copy back.
        /// </summary>
        private void ManageBaseMetal2ComfortFilling(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if(e.PropertyName == "Value" && string.IsNullOrEmpty(baseMetal1VM.Value)){
                baseMetal1VM.Value = baseMetal2VM.Value;
            }
        }

        public WeldDataVM(WeldData weldData, WpsDocumentVM wpsDocumentVM)
        {
            this.wpsDocumentVM = wpsDocumentVM;
            this.weldData = weldData;

            ParameterVMs = new ObservableCollection<ParameterVM>();
            weldData.Parameters.ForEach(e => ParameterVMs.Add(new ParameterVM(e, wpsDocumentVM, null)));

            baseMetal1VM = ModelTreeHelper.GetParameterVMForName("BaseMetal1", ParameterVMs);
            baseMetal2VM = ModelTreeHelper.GetParameterVMForName("BaseMetal2", ParameterVMs);

            // The handlers read both fields, so both lookups above must have run before these
            // subscriptions.
            baseMetal1VM.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(ManageBaseMetal1ComfortFilling);
            baseMetal2VM.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(ManageBaseMetal2ComfortFilling);

        }
    }
}
