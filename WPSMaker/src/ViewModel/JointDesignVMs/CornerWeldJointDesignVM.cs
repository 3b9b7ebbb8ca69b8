/*
 * Wraps a corner weld design, exposes its Angle, and marks the corner weld choice in the dialog.
 */
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.View.Dialogs;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    class CornerWeldJointDesignVM : DesignBaseVM
    {
        #region Constructors

        public CornerWeldJointDesignVM(CornerWeldDesign design)
            : base(design)
        {
      
        }

        #endregion

        #region Interface

        /// <summary>
        /// Writes through to CornerWeldDesign.Angle and raises a change only when the value
        /// differs.
        /// </summary>
        public double Angle
        {
            get
            {
                return ((CornerWeldDesign)this.Design).Angle;
            }
            set
            {
                if (((CornerWeldDesign)this.Design).Angle != value)
                {
                    ((CornerWeldDesign)this.Design).Angle = value;
                    this.RaisePropertyChanged("Angle");
                }
            }
        }

        #endregion

        #region Overrides

        public override void InitSelectDesignButtonIsChecked(JointDesignDialog dialog)
        {
            dialog.CornerWeldRadioButton.IsChecked = true;
        }

        #endregion
    }
}
