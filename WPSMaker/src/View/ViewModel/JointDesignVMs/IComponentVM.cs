/*
 * Exposes an IComponent's Width, Thickness and BevelAngle for binding. Each setter writes through
 * to the wrapped component and raises a change only when the value differs.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	class IComponentVM : ComponentBaseVM
	{
		/// <summary>
		/// The component is cast to ComponentBase to reach the base constructor.
		/// </summary>
		public IComponentVM(IComponent component)
			: base((ComponentBase)component)
		{
		}

		public float Width
		{
			get { return ((IComponent)this.Component).Width; }
			set
			{
				if (((IComponent)this.Component).Width != value)
				{
					((IComponent)this.Component).Width = value;
					OnPropertyChanged("Width");
				}
			}
		}
		/// <summary>
		/// Height reads and writes the component's Thickness and raises "Height", not "Thickness".
		/// </summary>
		public float Height
		{
			get { return ((IComponent)this.Component).Thickness; }
			set
			{
				if (((IComponent)this.Component).Thickness != value)
				{
					((IComponent)this.Component).Thickness = value;
					OnPropertyChanged("Height");
				}
			}
		}
		public double BevelAngle
		{
			get { return ((IComponent)this.Component).BevelAngle; }
			set
			{
				if (((IComponent)this.Component).BevelAngle != value)
				{
					((IComponent)this.Component).BevelAngle = value;
					OnPropertyChanged("BevelAngle");
				}
			}
		}
	}
}
