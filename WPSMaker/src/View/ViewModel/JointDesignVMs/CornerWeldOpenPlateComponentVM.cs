/*
 * View model for a corner weld open plate component. BevelAngle, Thickness and DeltaX read from
 * the wrapped CornerWeldOpenPlateComponent and write back to it. Each setter writes and raises a
 * notification only when the new value differs.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	internal class CornerWeldOpenPlateComponentVM : ComponentBaseVM
	{
		#region [ Ctor ]

		public CornerWeldOpenPlateComponentVM(CornerWeldOpenPlateComponent component)
			: base(component)
		{ }

		#endregion [ Ctor ]

		#region [ Properties ]

		/// <summary>
		/// BevelAngle is a double, while Thickness and DeltaX are floats, so a bound editor
		/// converts to a different numeric type per field.
		/// </summary>
		public double BevelAngle
		{
			get { return (Component as CornerWeldOpenPlateComponent).BevelAngle; }
			set
			{
				if ((Component as CornerWeldOpenPlateComponent).BevelAngle != value)
				{
					(Component as CornerWeldOpenPlateComponent).BevelAngle = value;
					OnPropertyChanged("BevelAngle");
				}
			}
		}

		public float Thickness
		{
			get { return (Component as CornerWeldOpenPlateComponent).Thickness; }
			set
			{
				// Float comparison is exact, so any tiny difference counts as a change and
				// triggers a notification.
				if ((Component as CornerWeldOpenPlateComponent).Thickness != value)
				{
					(Component as CornerWeldOpenPlateComponent).Thickness = value;
					OnPropertyChanged("Thickness");
				}
			}
		}

		public float DeltaX
		{
			get { return (Component as CornerWeldOpenPlateComponent).DeltaX; }
			set
			{
				if ((Component as CornerWeldOpenPlateComponent).DeltaX != value)
				{
					(Component as CornerWeldOpenPlateComponent).DeltaX = value;
					OnPropertyChanged("DeltaX");
				}
			}
		}
		#endregion [ Properties ]
	}
}
