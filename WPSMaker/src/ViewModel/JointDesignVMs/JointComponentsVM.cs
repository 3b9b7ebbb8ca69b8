/*
 * Binds editable dimensions of joint components, and the gap of one weld design, to the UI. Each
 * view model wraps a concrete domain component or design. Each property casts the base Component
 * or Design to that concrete type and reads or writes straight through, raising a notification
 * only when the value actually differs. DesignBaseVM listens to these notifications on its
 * component view models, so editing a dimension here makes the owning design view model raise a
 * change of its Design. Angles are exposed as double and lengths as float, matching the wrapped
 * members.
 */
namespace WPSMaker.ViewModel.JointDesignVMs
{
    using WPSMaker.Domain.JointDesign.Component;
    using WPSMaker.Domain.JointDesign.Design;

    /// <summary>
    /// Exposes bevel angle, thickness and width of the wrapped IComponent.
    /// </summary>
    internal class IComponentVM : ComponentBaseVM
    {
        #region Constructors
        public IComponentVM(IComponent component)
            : base(component)
        {
        }
        #endregion

        #region Public properties
        public double BevelAngle
        {
            get
            {
                return ((IComponent)this.Component).BevelAngle;
            }
            set
            {
                // Exact comparison means setting the same angle again raises nothing.
                if (((IComponent)this.Component).BevelAngle != value)
                {
                    ((IComponent)this.Component).BevelAngle = value;
                    this.RaisePropertyChanged("BevelAngle");
                }
            }
        }

        /// <summary>
        /// Presents the component's Thickness under the name Height, and the notification uses
        /// "Height", so bindings must use that name.
        /// </summary>
        public float Height
        {
            get
            {
                return ((IComponent)this.Component).Thickness;
            }
            set
            {
                // The float comparison is exact, so a value that differs only in the last bit
                // still counts as a change.
                if (((IComponent)this.Component).Thickness != value)
                {
                    ((IComponent)this.Component).Thickness = value;
                    this.RaisePropertyChanged("Height");
                }
            }
        }

        public float Width
        {
            get
            {
                return ((IComponent)this.Component).Width;
            }
            set
            {
                if (((IComponent)this.Component).Width != value)
                {
                    ((IComponent)this.Component).Width = value;
                    this.RaisePropertyChanged("Width");
                }
            }
        }
        #endregion
    }

    /// <summary>
    /// Design view model for overlap welds, adding the gap between the parts.
    /// </summary>
    internal class OverlapWeldJointDesignVM : DesignBaseVM
    {
        public OverlapWeldJointDesignVM(OverlapWeldDesign design)
            : base(design)
        {
        }

        /// <summary>
        /// Reads and writes the gap on the wrapped OverlapWeldDesign; a change raises only "Gap",
        /// not a Design change through OnDataChanged.
        /// </summary>
        public double Gap
        {
            get
            {
                return ((OverlapWeldDesign)Design).Gap;
            }

            set
            {
                // Compares against the design's current gap so that rebinding the same value
                // raises nothing.
                if (((OverlapWeldDesign)Design).Gap != value)
                {
                    ((OverlapWeldDesign)Design).Gap = value;
                    this.RaisePropertyChanged("Gap");
                }
            }
        }

        /// <summary>
        /// Called with the joint design dialog so that the overlap weld option shows as selected
        /// for this design.
        /// </summary>
        public override void InitSelectDesignButtonIsChecked(View.Dialogs.JointDesignDialog dialog)
        {
            dialog.OverlapWeldRadioButton.IsChecked = true;
        }
    }

    /// <summary>
    /// Pipe components get no editable dimensions here beyond what the base view model offers.
    /// </summary>
    internal class PipeComponentVM : ComponentBaseVM
    {
        #region Constructors
        public PipeComponentVM(PipeComponent component)
            : base(component)
        {
        }
        #endregion
    }
    
    /// <summary>
    /// Exposes length and thickness of the wrapped plate.
    /// </summary>
    internal class PlateComponentVM : ComponentBaseVM
    {
        #region Constructors
        public PlateComponentVM(PlateComponent component)
            : base(component)
        {
        }
        #endregion

        #region Public properties
        /// <summary>
        /// The cast to PlateComponent fails at run time if the base holds another component type;
        /// the constructor accepts only a plate.
        /// </summary>
        public float Length
        {
            get
            {
                // Nothing is cached here. Each read goes to the plate, so a change made directly
                // on the component shows on the next read, though without a notification.
                return ((PlateComponent)this.Component).Length;
            }
            set
            {
                if (((PlateComponent)this.Component).Length != value)
                {
                    ((PlateComponent)this.Component).Length = value;
                    this.RaisePropertyChanged("Length");
                }
            }
        }

        public float Thickness
        {
            get
            {
                return ((PlateComponent)this.Component).Thickness;
            }
            set
            {
                if (((PlateComponent)this.Component).Thickness != value)
                {
                    ((PlateComponent)this.Component).Thickness = value;
                    this.RaisePropertyChanged("Thickness");
                }
            }
        }
        #endregion
    }

    /// <summary>
    /// Exposes the U component's horizontal line length, face, thickness, top angle and top radius.
    /// </summary>
    internal class UComponentVM : ComponentBaseVM
    {
        #region Constructors
        public UComponentVM(UComponent component)
            : base(component)
        {
        }
        #endregion

        #region Public properties
        public float HorizontalLineLength
        {
            get
            {
                return ((UComponent)this.Component).HorizontalLineLength;
            }
            set
            {
                // Raised only after the component has been updated, so a handler reading the
                // property sees the new value.
                if (((UComponent)this.Component).HorizontalLineLength != value)
                {
                    ((UComponent)this.Component).HorizontalLineLength = value;
                    this.RaisePropertyChanged("HorizontalLineLength");
                }
            }
        }
        
        public float Face
        {
            get
            {
                return ((UComponent)this.Component).Face;
            }
            set
            {
                if (((UComponent)this.Component).Face != value)
                {
                    ((UComponent)this.Component).Face = value;
                    this.RaisePropertyChanged("Face");
                }
            }
        }
        
        public float Thickness
        {
            get
            {
                return ((UComponent)this.Component).Thickness;
            }
            set
            {
                if (((UComponent)this.Component).Thickness != value)
                {
                    ((UComponent)this.Component).Thickness = value;
                    this.RaisePropertyChanged("Thickness");
                }
            }
        }

        /// <summary>
        /// The angle is a double while the lengths are floats, so bound values convert to different
        /// numeric types.
        /// </summary>
        public double TopAngle
        {
            get
            {
                return ((UComponent)this.Component).TopAngle;
            }
            set
            {
                if (((UComponent)this.Component).TopAngle != value)
                {
                    ((UComponent)this.Component).TopAngle = value;
                    this.RaisePropertyChanged("TopAngle");
                }
            }
        }

        /// <summary>
        /// A new radius raises "TopRadius", which DesignBaseVM forwards as a data change when this
        /// view model is one of its components.
        /// </summary>
        public float TopRadius
        {
            get
            {
                return ((UComponent)this.Component).TopRadius;
            }
            set
            {
                if (((UComponent)this.Component).TopRadius != value)
                {
                    ((UComponent)this.Component).TopRadius = value;
                    this.RaisePropertyChanged("TopRadius");
                }
            }
        }
        #endregion
    }
    
    /// <summary>
    /// Exposes the X component's horizontal line length, top and bottom angles, center, face and
    /// thickness.
    /// </summary>
    internal class XComponentVM : ComponentBaseVM
    {
        public XComponentVM(XComponent component)
            : base(component)
        {
        }

        #region Public properties
        public float HorizontalLineLength
        {
            get
            {
                return ((XComponent)this.Component).HorizontalLineLength;
            }
            set
            {
                if (((XComponent)this.Component).HorizontalLineLength != value)
                {
                    ((XComponent)this.Component).HorizontalLineLength = value;
                    this.RaisePropertyChanged("HorizontalLineLength");
                }
            }
        }
        
        /// <summary>
        /// The bottom angle is a separate member from the top angle, and each raises its own
        /// notification.
        /// </summary>
        public double BottomAngle
        {
            get
            {
                return ((XComponent)this.Component).BottomAngle;
            }
            set
            {
                if (((XComponent)this.Component).BottomAngle != value)
                {
                    ((XComponent)this.Component).BottomAngle = value;
                    this.RaisePropertyChanged("BottomAngle");
                }
            }
        }
        
        /// <summary>
        /// Writes Center straight into the XComponent; no range check is made here.
        /// </summary>
        public float Center
        {
            get
            {
                return ((XComponent)this.Component).Center;
            }
            set
            {
                // The notification follows the write, so the data change DesignBaseVM forwards
                // sees the updated center.
                if (((XComponent)this.Component).Center != value)
                {
                    ((XComponent)this.Component).Center = value;
                    this.RaisePropertyChanged("Center");
                }
            }
        }
        
        public float Face
        {
            get
            {
                return ((XComponent)this.Component).Face;
            }
            set
            {
                if (((XComponent)this.Component).Face != value)
                {
                    ((XComponent)this.Component).Face = value;
                    this.RaisePropertyChanged("Face");
                }
            }
        }
        
        public float Thickness
        {
            get
            {
                return ((XComponent)this.Component).Thickness;
            }
            set
            {
                if (((XComponent)this.Component).Thickness != value)
                {
                    ((XComponent)this.Component).Thickness = value;
                    this.RaisePropertyChanged("Thickness");
                }
            }
        }

        public double TopAngle
        {
            // Shares the TopAngle name with the U and Y view models, so a view bound by name can
            // use any of them.
            get
            {
                return ((XComponent)this.Component).TopAngle;
            }
            set
            {
                if (((XComponent)this.Component).TopAngle != value)
                {
                    ((XComponent)this.Component).TopAngle = value;
                    this.RaisePropertyChanged("TopAngle");
                }
            }
        }
        #endregion
    }

    /// <summary>
    /// Exposes the Y component's horizontal line length, face, thickness and top angle.
    /// </summary>
    internal class YComponentVM : ComponentBaseVM
    {
        #region Constructors
        public YComponentVM(YComponent component)
            : base(component)
        {
        }
        #endregion

        #region Public properties
        public float HorizontalLineLength
        {
            get
            {
                // Reads through the cast each time, so a Y view model must be built with a
                // YComponent.
                return ((YComponent)this.Component).HorizontalLineLength;
            }
            set
            {
                if (((YComponent)this.Component).HorizontalLineLength != value)
                {
                    ((YComponent)this.Component).HorizontalLineLength = value;
                    this.RaisePropertyChanged("HorizontalLineLength");
                }
            }
        }
        
        public float Face
        {
            get
            {
                return ((YComponent)this.Component).Face;
            }
            set
            {
                if (((YComponent)this.Component).Face != value)
                {
                    ((YComponent)this.Component).Face = value;
                    this.RaisePropertyChanged("Face");
                }
            }
        }
        
        public float Thickness
        {
            get
            {
                return ((YComponent)this.Component).Thickness;
            }
            set
            {
                if (((YComponent)this.Component).Thickness != value)
                {
                    ((YComponent)this.Component).Thickness = value;
                    this.RaisePropertyChanged("Thickness");
                }
            }
        }

        /// <summary>
        /// Only a top angle exists here, unlike the X component, which also has a bottom angle.
        /// </summary>
        public double TopAngle
        {
            get
            {
                return ((YComponent)this.Component).TopAngle;
            }
            set
            {
                if (((YComponent)this.Component).TopAngle != value)
                {
                    ((YComponent)this.Component).TopAngle = value;
                    this.RaisePropertyChanged("TopAngle");
                }
            }
        }
        #endregion
    }
}
