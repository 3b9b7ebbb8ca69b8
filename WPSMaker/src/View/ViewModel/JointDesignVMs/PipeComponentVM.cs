/*
 * Wraps a PipeComponent and adds nothing to its base view model.
 */
using WPSMaker.Domain.JointDesign.Component;

namespace WPSMaker.View.ViewModel.JointDesignVMs
{
	class PipeComponentVM : ComponentBaseVM
	{
		public PipeComponentVM(PipeComponent component)
			: base(component)
		{
		}
	}
}
