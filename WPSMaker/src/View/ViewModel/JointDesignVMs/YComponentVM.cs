/*
 * Exposes the Y component's Face, Thickness and TopAngle for binding. Each setter casts Component
 * to YComponent, writes the new value through and raises a change only when it differs from the
 * stored one.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	class YComponentVM : ComponentBaseVM
	{
		public YComponentVM(YComponent yComponent)
			: base(yComponent)
		{
		}

		public float Face
		{
			get { return ((YComponent)this.Component).Face; }
			set
			{
				if (((YComponent)this.Component).Face != value)
				{
					((YComponent)this.Component).Face = value;
					OnPropertyChanged("Face");
				}
			}
		}
		public float Thickness
		{
			get { return ((YComponent)this.Component).Thickness; }
			set
			{
				if (((YComponent)this.Component).Thickness != value)
				{
					((YComponent)this.Component).Thickness = value;
					OnPropertyChanged("Thickness");
				}
			}
		}
		public double TopAngle
		{
			get { return ((YComponent)this.Component).TopAngle; }
			set
			{
				if (((YComponent)this.Component).TopAngle != value)
				{
					((YComponent)this.Component).TopAngle = value;
					OnPropertyChanged("TopAngle");
				}
			}
		}
	}
}
