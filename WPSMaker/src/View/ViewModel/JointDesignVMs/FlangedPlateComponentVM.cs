/*
 * View model for a flanged plate component that exposes the wrapped component's Thickness and
 * TopRadius. Each setter writes through to the FlangedPlateComponent and raises a notification
 * only when the float value differs exactly from the stored one.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	internal class FlangedPlateComponentVM : ComponentBaseVM
	{
		#region [ Ctor ]

		public FlangedPlateComponentVM(FlangedPlateComponent flangedPlateComponent)
			: base(flangedPlateComponent)
		{ }

		#endregion [ Ctor ]

		#region [ Properties ]

		public float Thickness
		{
			get { return (Component as FlangedPlateComponent).Thickness; }
			set
			{
				if ((Component as FlangedPlateComponent).Thickness != value)
				{
					(Component as FlangedPlateComponent).Thickness = value;
					OnPropertyChanged("Thickness");
				}
			}
		}

		public float TopRadius
		{
			get { return (Component as FlangedPlateComponent).TopRadius; }
			set
			{
				if ((Component as FlangedPlateComponent).TopRadius != value)
				{
					(Component as FlangedPlateComponent).TopRadius = value;
					OnPropertyChanged("TopRadius");
				}
			}
		}
		#endregion [ Properties ]
	}
}
