/*
 * Exposes a plate component's Thickness for binding. It writes through to the wrapped component
 * and raises "Thickness" only when the new value differs.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	class PlateComponentVM : ComponentBaseVM
	{
		public PlateComponentVM(PlateComponent component)
			: base(component)
		{
		}

		public float Thickness
		{
			get { return ((PlateComponent)this.Component).Thickness; }
			set
			{
				if (((PlateComponent)this.Component).Thickness != value)
				{
					((PlateComponent)this.Component).Thickness = value;
					OnPropertyChanged("Thickness");
				}
			}
		}
	}
}
