/*
 * Exposes the width, bevel angle, DeltaX and thickness of a corner weld open plate component as
 * bindable properties. Each getter reads the wrapped component, cast to
 * CornerWeldOpenPlateComponent. Each setter writes to the component and raises a change only when
 * the new value differs, so writing back an equal value does nothing.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    class CornerWeldOpenPlateComponentVM : ComponentBaseVM
    {
        #region Construtors

        /// <summary>
        /// CreateComponentVM builds this view model for the CornerWeldOpenPlate type. The casts in
        /// the properties depend on this constructor's parameter type.
        /// </summary>
        public CornerWeldOpenPlateComponentVM(CornerWeldOpenPlateComponent component)
            : base(component)
        {
        }

        #endregion

        #region Interface

        /// <summary>
        /// Compared with exact float equality, so any difference, however small, is written and
        /// raised.
        /// </summary>
        public float Width
        {
            get
            {
                return ((CornerWeldOpenPlateComponent)this.Component).Width;
            }
            set
            {
                if (((CornerWeldOpenPlateComponent)this.Component).Width != value)
                {
                    ((CornerWeldOpenPlateComponent)this.Component).Width = value;
                    this.RaisePropertyChanged("Width");
                }
            }
        }

        /// <summary>
        /// This is the only double here; Width, DeltaX and Thickness are float.
        /// </summary>
        public double BevelAngle
        {
            get
            {
                return ((CornerWeldOpenPlateComponent)this.Component).BevelAngle;
            }
            set
            {
                if (((CornerWeldOpenPlateComponent)this.Component).BevelAngle != value)
                {
                    ((CornerWeldOpenPlateComponent)this.Component).BevelAngle = value;
                    this.RaisePropertyChanged("BevelAngle");
                }
            }
        }

        public float DeltaX
        {
            get
            {
                return ((CornerWeldOpenPlateComponent)this.Component).DeltaX;
            }
            set
            {
                if (((CornerWeldOpenPlateComponent)this.Component).DeltaX != value)
                {
                    ((CornerWeldOpenPlateComponent)this.Component).DeltaX = value;
                    this.RaisePropertyChanged("DeltaX");
                }
            }
        }

        public float Thickness
        {
            get
            {
                return ((CornerWeldOpenPlateComponent)this.Component).Thickness;
            }
            set
            {
                if (((CornerWeldOpenPlateComponent)this.Component).Thickness != value)
                {
                    ((CornerWeldOpenPlateComponent)this.Component).Thickness = value;
                    this.RaisePropertyChanged("Thickness");
                }
            }
        }

        #endregion
    }
}
