/*
 * Exposes the X component's Thickness, TopAngle, BottomAngle, Face and Center for binding. Every
 * getter casts Component to XComponent and reads the matching member. Every setter writes through
 * and raises a change named after the property, only when the value differs, so repeated equal
 * writes stay silent.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	class XComponentVM : ComponentBaseVM
	{
		public XComponentVM(XComponent component)
			: base(component)
		{
		}

		public float Thickness
		{
			get { return ((XComponent)this.Component).Thickness; }
			set
			{
				if (((XComponent)this.Component).Thickness != value)
				{
					((XComponent)this.Component).Thickness = value;
					OnPropertyChanged("Thickness");
				}
			}
		}
		public double TopAngle
		{
			get { return ((XComponent)this.Component).TopAngle; }
			set
			{
				if (((XComponent)this.Component).TopAngle != value)
				{
					((XComponent)this.Component).TopAngle = value;
					OnPropertyChanged("TopAngle");
				}
			}
		}
		/// <summary>
		/// BottomAngle is kept separately from TopAngle, so each side's angle can be set on its
		/// own.
		/// </summary>
		public double BottomAngle
		{
			get { return ((XComponent)this.Component).BottomAngle; }
			set
			{
				if (((XComponent)this.Component).BottomAngle != value)
				{
					((XComponent)this.Component).BottomAngle = value;
					OnPropertyChanged("BottomAngle");
				}
			}
		}
		public float Face
		{
			get { return ((XComponent)this.Component).Face; }
			set
			{
				if (((XComponent)this.Component).Face != value)
				{
					((XComponent)this.Component).Face = value;
					OnPropertyChanged("Face");
				}
			}
		}
		/// <summary>
		/// Center is a float like Thickness and Face, while both angles are doubles.
		/// </summary>
		public float Center
		{
			get { return ((XComponent)this.Component).Center; }
			set
			{
				if (((XComponent)this.Component).Center != value)
				{
					((XComponent)this.Component).Center = value;
					OnPropertyChanged("Center");
				}
			}
		}
	}
}
