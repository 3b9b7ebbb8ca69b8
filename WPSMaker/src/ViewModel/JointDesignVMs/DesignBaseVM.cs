/*
 * Wraps a joint design for binding and keeps two optional component view models in step with the
 * design's two component slots. Assigning a component view model writes its component back into
 * the design and subscribes to its changes. Any component property change then goes through
 * OnDataChanged, which by default raises a change of Design. CreateDesignVM picks the concrete
 * subclass from the design type, and SetDefaultComponent lets the design build a default component
 * before wrapping it.
 */
namespace WPSMaker.ViewModel.JointDesignVMs
{
    using WPSMaker.View.Dialogs;
    using WPSMaker.Domain.JointDesign.Component;
    using WPSMaker.Domain.JointDesign.Design;
    using WPSCommon.Util;
    

    public abstract class DesignBaseVM : ViewModelBase
    {
        #region Private fields
        private ComponentBaseVM component1VM;
        private ComponentBaseVM component2VM;

        private DesignBase design;
        #endregion

        #region Constructors
        /// <summary>
        /// Going through the property setters means the wrapped components are written back into
        /// the design and their change events are hooked up at construction; a null component slot
        /// gets no view model.
        /// </summary>
        public DesignBaseVM(DesignBase design)
        {
            this.Design = design;

            if (this.Design.Component1 != null)
            {
                this.Component1VM = ComponentBaseVM.CreateComponentVM(this.Design.Component1);
            }
            if (this.Design.Component2 != null)
            {
                this.Component2VM = ComponentBaseVM.CreateComponentVM(this.Design.Component2);
            }
        }
        #endregion

        #region Public properties
        public ComponentBaseVM Component1VM
        {
            get
            {
                return this.component1VM;
            }
            set
            {
                if (this.component1VM != value)
                {
                    this.component1VM = value;

                    if (value != null)
                    {
                        this.Design.Component1 = value.Component;
                        // Any property change on the component view model is reported as a data
                        // change of this design.
                        this.component1VM.PropertyChanged += (o, e) => this.OnDataChanged(true);
                    }
                    else
                    {
                        this.design.Component1 = null;
                    }

                    // Raised after the design slot is updated, so listeners reading Design see the
                    // new component.
                    this.OnDataChanged(false);
                    this.RaisePropertyChanged("Component1VM");
                }
            }
        }

        public ComponentBaseVM Component2VM
        {
            get
            {
                return this.component2VM;
            }
            set
            {
                if (this.component2VM != value)
                {
                    this.component2VM = value;

                    if (value != null)
                    {
                        this.component2VM.PropertyChanged += (o, e) => this.OnDataChanged(true);
                        this.Design.Component2 = value.Component;
                    }
                    else
                    {
                        this.design.Component2 = null;
                    }

                    this.OnDataChanged(false);
                    this.RaisePropertyChanged("Component2VM");
                }
            }
        }

        public DesignBase Design
        {
            get
            {
                return this.design;
            }
            private set
            {
                if (this.design != value)
                {
                    this.design = value;

                    this.OnDataChanged(false);
                    this.RaisePropertyChanged("Design");
                }
            }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Casts the design to the type matching JointDesignType; an unlisted type returns null.
        /// </summary>
        public static DesignBaseVM CreateDesignVM(DesignBase design)
        {
            switch (design.JointDesignType)
            {
                case DesignType.ButtWeld:
                    return new ButtWeldJointDesignVM((ButtWeldDesign)design);
                case DesignType.FilletWeld:
                    return new FilletWeldJointDesignVM((FilletWeldDesign)design);
                case DesignType.CornerWeld:
                    return new CornerWeldJointDesignVM((CornerWeldDesign)design);
                case DesignType.OverlapWeld:
                    return new OverlapWeldJointDesignVM((OverlapWeldDesign)design);
                case DesignType.FlangedWeld:
                    return new FlangedWeldJointDesignVM((FlangedWeldDesign)design);
                default:
                    return default(DesignBaseVM);
            }
        }

        public void SetDefaultComponent(ComponentType type, int componentNumber)
        {
            // The design creates the component first, and the new view model then wraps whatever
            // the design now holds.
            this.Design.SetDefaultComponent(type, componentNumber);

            // Any number other than 1 is treated as the second component.
            if (componentNumber == 1)
            {
                this.Component1VM = ComponentBaseVM.CreateComponentVM(this.Design.Component1);
            }
            else
            {
                this.Component2VM = ComponentBaseVM.CreateComponentVM(this.Design.Component2);
            }
        }
        #endregion

        #region Protected methods
        /// <summary>
        /// The base ignores the flag and always raises Design. Subclasses may override it to tell
        /// component property changes (true) from slot or design replacement (false).
        /// </summary>
        protected virtual void OnDataChanged(bool propertyChanged = false)
        {
            this.RaisePropertyChanged("Design");
        }
        #endregion

        /// <summary>
        /// Lets each subclass check the dialog control that matches its design type.
        /// </summary>
        public abstract void InitSelectDesignButtonIsChecked(JointDesignDialog dialog);
    }
}
