/*
 * View model that passes the geometry of a DU component through to the wrapped DUComponent: face,
 * thickness, centre, and an angle and radius for both top and bottom. Each setter compares with
 * the stored value and writes and notifies only on a change, so re-assigning the same value causes
 * no event. The two angles are doubles and all other fields are floats, so bound editors convert
 * to different types.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	internal class DUComponentVM : ComponentBaseVM
	{
		#region [ Ctor/Dtor ]

		public DUComponentVM(DUComponent component)
			: base(component)
		{
		}

		#endregion [ Ctor/Dtor ]

		#region Properties

		public float Face
		{
			// The `as` cast gives null if Component is not a DUComponent, and the member access
			// then throws. The constructor only accepts a DUComponent.
			get { return (Component as DUComponent).Face; }
			set
			{
				if ((Component as DUComponent).Face != value)
				{
					(Component as DUComponent).Face = value;
					OnPropertyChanged("Face");
				}
			}
		}

		public float Thickness
		{
			get { return (Component as DUComponent).Thickness; }
			set
			{
				if ((Component as DUComponent).Thickness != value)
				{
					(Component as DUComponent).Thickness = value;
					OnPropertyChanged("Thickness");
				}
			}
		}

		public double TopAngle
		{
			get { return (Component as DUComponent).TopAngle; }
			set
			{
				// Doubles are compared exactly, so a value that differs only by rounding still
				// counts as a change.
				if ((Component as DUComponent).TopAngle != value)
				{
					(Component as DUComponent).TopAngle = value;
					OnPropertyChanged("TopAngle");
				}
			}
		}

		public float TopRadius
		{
			get { return (Component as DUComponent).TopRadius; }
			set
			{
				if ((Component as DUComponent).TopRadius != value)
				{
					(Component as DUComponent).TopRadius = value;
					OnPropertyChanged("TopRadius");
				}
			}
		}

		public double BottomAngle
		{
			get { return (Component as DUComponent).BottomAngle; }
			set
			{
				if ((Component as DUComponent).BottomAngle != value)
				{
					(Component as DUComponent).BottomAngle = value;
					OnPropertyChanged("BottomAngle");
				}
			}
		}

		public float BottomRadius
		{
			get { return (Component as DUComponent).BottomRadius; }
			set
			{
				if ((Component as DUComponent).BottomRadius != value)
				{
					(Component as DUComponent).BottomRadius = value;
					OnPropertyChanged("BottomRadius");
				}
			}
		}

		public float Center
		{
			get { return (Component as DUComponent).Center; }
			set
			{
				if ((Component as DUComponent).Center != value)
				{
					(Component as DUComponent).Center = value;
					OnPropertyChanged("Center");
				}
			}
		}

		#endregion [ Properties ]
	}
}
