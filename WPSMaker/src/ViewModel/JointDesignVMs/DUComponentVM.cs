/*
 * Exposes the dimensions of a DU component as bindable properties: a line length, two angles, two
 * radii, center, face and thickness. Every property reads the wrapped component cast to
 * DUComponent. On set, it writes the value back and raises a change named after the property, but
 * only when the value differs. CreateComponentVM creates this view model for the DU type.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    class DUComponentVM : ComponentBaseVM
    {
        #region Construtors

        /// <summary>
        /// Taking a DUComponent here is what makes the casts in every property valid.
        /// </summary>
        public DUComponentVM(DUComponent component)
            : base(component)
        {
         
        }

        #endregion

        #region Interface

        /// <summary>
        /// This is a float, as are the radii, center, face and thickness. The comparison is exact,
        /// so even a tiny change is written and raised.
        /// </summary>
        public float HorizontalLineLength
        {
            get
            {
                return ((DUComponent)this.Component).HorizontalLineLength;
            }
            set
            {
                if (((DUComponent)this.Component).HorizontalLineLength != value)
                {
                    ((DUComponent)this.Component).HorizontalLineLength = value;
                    this.RaisePropertyChanged("HorizontalLineLength");
                }
            }
        }

        /// <summary>
        /// The two angles are double, while the other values are float.
        /// </summary>
        public double BottomAngle
        {
            get
            {
                return ((DUComponent)this.Component).BottomAngle;
            }
            set
            {
                if (((DUComponent)this.Component).BottomAngle != value)
                {
                    ((DUComponent)this.Component).BottomAngle = value;
                    this.RaisePropertyChanged("BottomAngle");
                }
            }
        }

        /// <summary>
        /// Any radius value is passed through; no range is enforced here.
        /// </summary>
        public float BottomRadius
        {
            get
            {
                return ((DUComponent)this.Component).BottomRadius;
            }
            set
            {
                if (((DUComponent)this.Component).BottomRadius != value)
                {
                    ((DUComponent)this.Component).BottomRadius = value;
                    this.RaisePropertyChanged("BottomRadius");
                }
            }
        }

        public float Center
        {
            get
            {
                return ((DUComponent)this.Component).Center;
            }
            set
            {
                if (((DUComponent)this.Component).Center != value)
                {
                    ((DUComponent)this.Component).Center = value;
                    this.RaisePropertyChanged("Center");
                }
            }
        }

        public float Face
        {
            get
            {
                return ((DUComponent)this.Component).Face;
            }
            set
            {
                if (((DUComponent)this.Component).Face != value)
                {
                    ((DUComponent)this.Component).Face = value;
                    this.RaisePropertyChanged("Face");
                }
            }
        }

        /// <summary>
        /// Writes DUComponent.Thickness only.
        /// </summary>
        public float Thickness
        {
            get
            {
                return ((DUComponent)this.Component).Thickness;
            }
            set
            {
                if (((DUComponent)this.Component).Thickness != value)
                {
                    ((DUComponent)this.Component).Thickness = value;
                    this.RaisePropertyChanged("Thickness");
                }
            }
        }

        /// <summary>
        /// Paired with BottomAngle. Each angle is stored separately, and neither setter touches the
        /// other.
        /// </summary>
        public double TopAngle
        {
            get
            {
                return ((DUComponent)this.Component).TopAngle;
            }
            set
            {
                if (((DUComponent)this.Component).TopAngle != value)
                {
                    ((DUComponent)this.Component).TopAngle = value;
                    this.RaisePropertyChanged("TopAngle");
                }
            }
        }

        /// <summary>
        /// Paired with BottomRadius in the same way; setting one radius leaves the other unchanged.
        /// </summary>
        public float TopRadius
        {
            get
            {
                return ((DUComponent)this.Component).TopRadius;
            }
            set
            {
                if (((DUComponent)this.Component).TopRadius != value)
                {
                    ((DUComponent)this.Component).TopRadius = value;
                    this.RaisePropertyChanged("TopRadius");
                }
            }
        }
        #endregion
    }
}
