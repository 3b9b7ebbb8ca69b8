/*
 * Base view model that holds a domain component and builds the matching view model subclass for
 * it. CreateComponentVM switches on component.Type and casts the component to the class for that
 * type. A null component, or a type with no case, yields null.
 */
using WPSCommon.Util;
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	public abstract class ComponentBaseVM : PropertyChangedBase
	{
		public ComponentBase Component { get; private set; }

		public ComponentBaseVM(ComponentBase component)
		{
			Component = component;
		}

		/// <summary>
		/// Each cast assumes Type agrees with the runtime class. If they disagree, the cast throws
		/// InvalidCastException.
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
	}
}
