/*
 * Holds the parent element and ParameterVM until they are needed; each GetEditor call builds a new
 * ParameterVMCustomLabelEditorUC from them, so no editor is shared between calls.
 */
using System.Windows;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
	public class ParameterVMCustomLabelEditorUCProvider : EditorBaseUCProvider
	{
		private ParameterVM parameterVM;

		private FrameworkElement parent;

		public ParameterVMCustomLabelEditorUCProvider(FrameworkElement parent, ParameterVM parameterVM)
		{
			this.parent = parent;
			this.parameterVM = parameterVM;
		}

		public override EditorBaseUC GetEditor()
		{
			return new ParameterVMCustomLabelEditorUC(parent, parameterVM);
		}
	}
}
