/*
 * Exposes the overlap weld design's Gap for binding. The setter writes through to the wrapped
 * design and raises "Gap" only when the value differs.
 */
using WPSMaker.Domain.JointDesign.Design;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	class OverlapWeldJointDesignVM : DesignBaseVM
	{
		public OverlapWeldJointDesignVM(OverlapWeldDesign design)
			: base(design)
		{ }

		/// <summary>
		/// Gap between the 2 connected plates
		/// </summary>
		public double Gap
		{
			get { return ((OverlapWeldDesign)Design).Gap ; }
			set
			{
				if (((OverlapWeldDesign)Design).Gap != value)
				{
					((OverlapWeldDesign)Design).Gap = value;
					OnPropertyChanged("Gap");
				}
			}
		}
	}
}
