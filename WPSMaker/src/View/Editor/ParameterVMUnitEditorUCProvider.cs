/*
 * Keeps the parent element and ParameterVM and hands them to a new ParameterVMUnitEditorUC on
 * every GetEditor call, so each caller gets its own editor.
 */
using System.Windows;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
	public class ParameterVMUnitEditorUCProvider : EditorBaseUCProvider
	{
		private ParameterVM parameterVM;

		private FrameworkElement parent;

		public ParameterVMUnitEditorUCProvider(FrameworkElement parent, ParameterVM parameterVM)
		{
			this.parent = parent;
			this.parameterVM = parameterVM;
		}

		public override EditorBaseUC GetEditor()
		{
			return new ParameterVMUnitEditorUC(parent, parameterVM);
		}
	}
}
