/*
 * Exposes the left extension line length, thickness and top radius of a flanged plate component as
 * bindable float properties. Getters read the wrapped component cast to FlangedPlateComponent.
 * Setters write to it and raise a change only when the value differs.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    class FlangedPlateComponentVM : ComponentBaseVM
    {
        #region Construtors

        /// <summary>
        /// CreateComponentVM builds this view model for the FlangedPlate type, which is what the
        /// property casts depend on.
        /// </summary>
        public FlangedPlateComponentVM(FlangedPlateComponent component)
            : base(component)
        {
        }

        #endregion

        #region Interface

        /// <summary>
        /// A length of zero or below is passed through; no range check is made here.
        /// </summary>
        public float LeftExtensionLineLength
        {
            get
            {
                return ((FlangedPlateComponent)this.Component).LeftExtensionLineLength;
            }
            set
            {
                if (((FlangedPlateComponent)this.Component).LeftExtensionLineLength != value)
                {
                    ((FlangedPlateComponent)this.Component).LeftExtensionLineLength = value;
                    this.RaisePropertyChanged("LeftExtensionLineLength");
                }
            }
        }

        public float Thickness
        {
            get
            {
                return ((FlangedPlateComponent)this.Component).Thickness;
            }
            set
            {
                if (((FlangedPlateComponent)this.Component).Thickness != value)
                {
                    ((FlangedPlateComponent)this.Component).Thickness = value;
                    this.RaisePropertyChanged("Thickness");
                }
            }
        }

        /// <summary>
        /// Uses exact float comparison, so any difference, however small, is written and raised.
        /// </summary>
        public float TopRadius
        {
            get
            {

                return ((FlangedPlateComponent)this.Component).TopRadius;
            }
            set
            {
                 if (((FlangedPlateComponent)this.Component).TopRadius != value)
                {
                    ((FlangedPlateComponent)this.Component).TopRadius = value;
                    this.RaisePropertyChanged("TopRadius");
                }
            }
        }
        #endregion
    }
}
