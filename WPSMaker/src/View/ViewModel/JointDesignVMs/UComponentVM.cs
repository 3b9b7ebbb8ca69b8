/*
 * Exposes the U component's Thickness, TopAngle, TopRadius and Face for binding. Each getter casts
 * Component to UComponent and reads it. Each setter writes through and raises a change named after
 * the property, but only when the value differs, so setting an equal value again is silent.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	class UComponentVM : ComponentBaseVM
	{
		public UComponentVM(UComponent component)
			: base(component)
		{
		}

		/// <summary>
		/// The float comparison is exact, so a value that differs only in its last digit still
		/// counts as a change and is raised.
		/// </summary>
		public float Thickness
		{
			get { return ((UComponent)this.Component).Thickness; }
			set
			{
				if (((UComponent)this.Component).Thickness != value)
				{
					((UComponent)this.Component).Thickness = value;
					OnPropertyChanged("Thickness");
				}
			}
		}
		/// <summary>
		/// TopAngle is a double while the other three are floats, matching the wrapped component's
		/// members.
		/// </summary>
		public double TopAngle
		{
			get { return ((UComponent)this.Component).TopAngle; }
			set
			{
				if (((UComponent)this.Component).TopAngle != value)
				{
					((UComponent)this.Component).TopAngle = value;
					OnPropertyChanged("TopAngle");
				}
			}
		}
		public float TopRadius
		{
			get { return ((UComponent)this.Component).TopRadius; }
			set
			{
				if (((UComponent)this.Component).TopRadius != value)
				{
					((UComponent)this.Component).TopRadius = value;
					OnPropertyChanged("TopRadius");
				}
			}
		}
		public float Face
		{
			get { return ((UComponent)this.Component).Face; }
			set
			{
				if (((UComponent)this.Component).Face != value)
				{
					((UComponent)this.Component).Face = value;
					OnPropertyChanged("Face");
				}
			}
		}
	}
}
