/*
 * Exposes the gap, thickness and top radius of a flanged weld design, and marks the flanged weld
 * choice in the dialog. Unlike the component view models, these values live on the design itself
 * and are doubles.
 */
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.View.Dialogs;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    class FlangedWeldJointDesignVM : DesignBaseVM
    {
        #region Constructors

        public FlangedWeldJointDesignVM(FlangedWeldDesign design)
            : base(design)
        {
        }

        #endregion

        #region Interface

        /// <summary>
        /// Writes through to FlangedWeldDesign.Gap, and an equal value is ignored, so no change is
        /// raised. Unlike the fillet design, no OnDataChanged call is made.
        /// </summary>
        public double Gap
        {
            get
            {
                return ((FlangedWeldDesign)this.Design).Gap;
            }
            set
            {
                if (((FlangedWeldDesign)this.Design).Gap != value)
                {
                    ((FlangedWeldDesign)this.Design).Gap = value;
                    this.RaisePropertyChanged("Gap");
                }
            }
        }

        /// <summary>
        /// This is the thickness of the design, separate from any component's Thickness.
        /// </summary>
        public double Thickness
        {
            get
            {
                return ((FlangedWeldDesign)this.Design).Thickness;
            }
            set
            {
                if (((FlangedWeldDesign)this.Design).Thickness != value)
                {
                    ((FlangedWeldDesign)this.Design).Thickness = value;
                    this.RaisePropertyChanged("Thickness");
                }
            }

        }

        public double TopRadius
        {
            get
            {
                return ((FlangedWeldDesign)this.Design).TopRadius;
            }
            set
            {
                if (((FlangedWeldDesign)this.Design).TopRadius != value)
                {
                    ((FlangedWeldDesign)this.Design).TopRadius = value;
                    this.RaisePropertyChanged("TopRadius");
                }
            }
        }
        #endregion

        #region Overrides

        /// <summary>
        /// Checks FlangedWeldRadioButton so the dialog shows this design type as the selected one.
        /// </summary>
        public override void InitSelectDesignButtonIsChecked(JointDesignDialog dialog)
        {
            dialog.FlangedWeldRadioButton.IsChecked = true;
        }

        #endregion
    }
}
