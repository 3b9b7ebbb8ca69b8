/*
 * View model for a corner weld joint that exposes the design's Angle and notifies only when the
 * value actually changes.
 */
using WPSMaker.Domain.JointDesign.Design;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	internal class CornerWeldJointDesignVM : DesignBaseVM
	{
		#region [Ctor]

		public CornerWeldJointDesignVM(CornerWeldDesign design)
			: base(design)
		{
		}

		#endregion [Ctor]

		public double Angle
		{
			get { return (Design as CornerWeldDesign).Angle; }
			set
			{
				if ((Design as CornerWeldDesign).Angle != value)
				{
					(Design as CornerWeldDesign).Angle = value;
					OnPropertyChanged("Angle");
				}
			}
		}
	}
}
