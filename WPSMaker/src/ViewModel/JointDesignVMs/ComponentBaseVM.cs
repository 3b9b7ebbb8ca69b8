/*
 * Serves as the base for component view models. It holds the domain component each one wraps. A
 * static factory picks the concrete view model from the component's Type and casts the component
 * to the matching class.
 */
using System;
using WPSCommon.Util;
using WPSMaker.Domain.JointDesign.Component;
using WPSMaker.Domain.JointDesign.Design;
using WPSMaker.View.Dialogs;

namespace WPSMaker.ViewModel.JointDesignVMs
{
    public abstract class ComponentBaseVM : ViewModelBase
    {
        #region Fields

        public const float SIZE_SCALEFACTOR = 1.2f;

        #endregion

        #region Constructors


        public ComponentBaseVM(ComponentBase component)
        {
            this.Component = component;
        }

        #endregion

        #region Interface

        /// <summary>
        /// Set only by the constructor. Subclasses cast it to their own component class in every
        /// property.
        /// </summary>
        public ComponentBase Component { get; private set; }

        /// <summary>
        /// Returns null for a null component and for any Type that has no case here. The cast
        /// follows Type, so a component whose Type disagrees with its class throws
        /// InvalidCastException. A DU type, for example, must come with a DUComponent.
        /// </summary>
        public static ComponentBaseVM CreateComponentVM(ComponentBase component)
        {
            if (component != null)
            {
                switch (component.Type)
                {
                    case ComponentType.DU:
                        return new DUComponentVM((DUComponent)component);
                    case ComponentType.U:
                        return new UComponentVM((UComponent)component);
                    case ComponentType.X:
                        return new XComponentVM((XComponent)component);
                    case ComponentType.Y:
                        return new YComponentVM((YComponent)component);
                    case ComponentType.Plate:
                        return new PlateComponentVM((PlateComponent)component);
                    case ComponentType.I:
                        return new IComponentVM((IComponent)component);
                    case ComponentType.Pipe:
                        return new PipeComponentVM((PipeComponent)component);
                    case ComponentType.FlangedPlate:
                        return new FlangedPlateComponentVM((FlangedPlateComponent)component);
                    case ComponentType.CornerWeldOpenPlate:
                        return new CornerWeldOpenPlateComponentVM((CornerWeldOpenPlateComponent)component);
                }
            }
            return null;
        }
        #endregion
    }
}
