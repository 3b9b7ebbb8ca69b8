/*
 * View model for a flanged weld joint that exposes the FlangedWeldDesign's thickness, top radius
 * and gap. Each setter writes through and raises a notification only when the value changes.
 */
using WPSMaker.Domain.JointDesign.Design;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	internal class FlangedWeldJointDesignVM : DesignBaseVM
	{
		#region [Ctor]

		public FlangedWeldJointDesignVM(FlangedWeldDesign design)
			: base(design)
		{
		}

		#endregion [Ctor]

		#region Properties

		public double Thickness
		{
			get { return (Design as FlangedWeldDesign).Thickness; }
			set
			{
				// The design stores Thickness and TopRadius as doubles here, while
				// FlangedPlateComponentVM exposes its component's fields as floats.
				if ((Design as FlangedWeldDesign).Thickness != value)
				{
					(Design as FlangedWeldDesign).Thickness = value;
					OnPropertyChanged("Thickness");
				}
			}
		}

		public double TopRadius
		{
			get { return (Design as FlangedWeldDesign).TopRadius; }
			set
			{
				if ((Design as FlangedWeldDesign).TopRadius != value)
				{
					(Design as FlangedWeldDesign).TopRadius = value;
					OnPropertyChanged("TopRadius");
				}
			}
		}

		public double Gap
		{
			get { return (Design as FlangedWeldDesign).Gap; }
			set
			{
				if ((Design as FlangedWeldDesign).Gap != value)
				{
					(Design as FlangedWeldDesign).Gap = value;
					OnPropertyChanged("Gap");
				}
			}
		}

		#endregion Properties
	}
}
