/*
 * Wraps each weld data parameter in a ParameterVM and links the two base metal parameters.
 * Entering a value in one fills the other while the other is still empty. The constructor must
 * build the view models before registering handlers, since the handlers attach to the base metal
 * view models that InitComponents looks up by name.
 */
namespace WPSMaker.ViewModel
{
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using WPSMaker.Domain;

    using WPSMaker.Domain.Interface;
    using WPSMaker.Util;
    using WPSCommon.Util;

    public class WeldDataVM : ViewModelBase
    {
        public ObservableCollection<ParameterVM> ParameterVMs;

        private WeldData weldData;

        private IWpsDocumentActions wpsDocActions;

        private ParameterVM baseMetal1VM;
        private ParameterVM baseMetal2VM;

        public WeldDataVM(WeldData weldData, IWpsDocumentActions wpsDocActions)
        {
            this.wpsDocActions = wpsDocActions;
            this.weldData = weldData;
            this.InitComponents();
            this.RegisterEventHandlers();
        }

        private void InitComponents()
        {
            this.ParameterVMs = new ObservableCollection<ParameterVM>();
            this.weldData.Parameters.ForEach(e =>
                {
                    this.ParameterVMs.Add(new ParameterVM(e, this.wpsDocActions));
                });

            // Both lookups assume parameters named BaseMetal1 and BaseMetal2 exist in the weld
            // data.
            this.baseMetal1VM = ModelTreeHelper.GetParameterVMForName("BaseMetal1", this.ParameterVMs);
            this.baseMetal2VM = ModelTreeHelper.GetParameterVMForName("BaseMetal2", this.ParameterVMs);
        }

        /// <summary>
        /// If "S355" is entered in BaseMetal1 while BaseMetal2 is empty, BaseMetal2 becomes "S355".
        /// If that raises a change, the reverse handler finds BaseMetal1 filled and does nothing,
        /// so the pair cannot bounce back and forth.
        /// </summary>
        private void ManageBaseMetal1ComfortFilling(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Value" && string.IsNullOrEmpty(this.baseMetal2VM.Value))
            {
                this.baseMetal2VM.Value = this.baseMetal1VM.Value;
            }
        }

        private void ManageBaseMetal2ComfortFilling(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "Value" && string.IsNullOrEmpty(this.baseMetal1VM.Value))
            {
                this.baseMetal1VM.Value = this.baseMetal2VM.Value;
            }
        }

        private void RegisterEventHandlers()
        {
            this.baseMetal1VM.PropertyChanged += ManageBaseMetal1ComfortFilling;
            this.baseMetal2VM.PropertyChanged += ManageBaseMetal2ComfortFilling;
        }
    }
}
