/*
 * Base view model for a joint design that keeps Component1VM/Component2VM in step with the
 * design's Component1/Component2. Every component change, and every component view-model swap, is
 * raised as a "Design" property change via OnDataChanged. The static factory picks the concrete
 * view model from the design type.
 */
using System.ComponentModel;
using WPSCommon.Util;
using WPSMaker.Domain.JointDesign;



namespace WPSMaker.View.ViewModel.JointDesignVMs
{
    public abstract class DesignBaseVM : PropertyChangedBase , INotifyPropertyChanged
    {
        Design.DesignBase design;
        ComponentBaseVM component1VM;
        ComponentBaseVM component2VM;

        public DesignBaseVM(Design.DesignBase design)
        {
            // This goes through the private setter, which calls the virtual OnDataChanged. An
            // override in a subclass therefore runs before that subclass's constructor body.
            this.Design = design;
            if (this.Design.Component1 != null)
                this.Component1VM = ComponentBaseVM.CreateComponentVM(this.Design.Component1);
            if (this.Design.Component2 != null)
                this.Component2VM = ComponentBaseVM.CreateComponentVM(this.Design.Component2);
        }

        public Design.DesignBase Design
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
                    this.OnDataChanged();
                    this.OnPropertyChanged("Design");
                }
            }
        }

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
                    // Assigning a view model also stores its component in the design and forwards
                    // its changes. Assigning null removes the component from the design.
                    if (value != null)
                    {
                        this.Design.Component1 = value.Component;
                        this.component1VM.PropertyChanged += (o, e) =>
                        {
                            this.OnDataChanged();
                        };
                    }else
                    {
                        this.design.Component1 = null;
                    }
                    
                   
                   
                    this.OnDataChanged();
                    this.OnPropertyChanged("Component1VM");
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
                    // Mirrors Component1VM for the second component.
                    if (value != null)
                    {

                        this.component2VM.PropertyChanged += (o, e) =>
                        {
                            this.OnDataChanged();
                        };
                        this.Design.Component2 = value.Component;
                    }else
                    {
                        this.design.Component2 = null;
                    }
                   
                    this.OnDataChanged();
                    this.OnPropertyChanged("Component2VM");
                }
            }
        }
        protected virtual void OnDataChanged()
        {

            this.OnPropertyChanged("Design");
        }


        /// <summary>
        /// create correct viewmodel for Design
        /// </summary>
        public static DesignBaseVM CreateDesignVM(WPSMaker.Domain.JointDesign.Design.DesignBase design)
        {
            // Each case casts to the matching design class, so a design whose JointDesignType
            // disagrees with its class throws InvalidCastException. Any unlisted type returns
            // null.
            switch (design.JointDesignType)
            {
                case WPSMaker.Domain.JointDesign.Design.DesignType.ButtWeld:
                    return new ButtWeldJointDesignVM((Design.ButtWeldDesign)design);

                case WPSMaker.Domain.JointDesign.Design.DesignType.FilletWeld:
                    return new FilletWeldJointDesignVM((Design.FilletWeldDesign)design);

                case WPSMaker.Domain.JointDesign.Design.DesignType.CornerWeld:
                    return new CornerWeldJointDesignVM((Design.CornerWeldDesign)design);

                case WPSMaker.Domain.JointDesign.Design.DesignType.OverlapWeld:
                    return new OverlapWeldJointDesignVM((Design.OverlapWeldDesign)design);

                case WPSMaker.Domain.JointDesign.Design.DesignType.FlangedWeld:
                    return new FlangedWeldJointDesignVM((Design.FlangedWeldDesign)design);
                default:
                    return null;
            }
        }

        /// <summary>
        /// set the default component (if there is no component assigned)
        /// </summary>
        public void SetDefaultComponent(Domain.JointDesign.Component.ComponentType type, int componentNumber)
        {
            this.Design.SetDefaultComponent(type, componentNumber);
            // Only 1 selects the first component; any other number, including 0, targets the
            // second. A new view model is built from the design's updated component and assigned
            // through the setter, so change forwarding is attached.
            if (componentNumber == 1)
            {
                this.Component1VM = ComponentBaseVM.CreateComponentVM(this.Design.Component1);
            }
                
            else
            {
                this.Component2VM = ComponentBaseVM.CreateComponentVM(this.Design.Component2);
            }
        }
    }
}
