/*
 * Stores the parent element, parameter, welding process and document settings so that each
 * GetEditor call can build a fresh ParameterVMMetalGasEditorUC. The metal and gas dialogs opened
 * by that editor receive the welding process and settings held here.
 */
using System.Windows;
using WPSMaker.Domain;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
	public class ParameterVMMetalGasEditorUCProvider : EditorBaseUCProvider
	{
		private DocumentSettings documentSettings;

		private ParameterVM parameterVM;

		private FrameworkElement parent;

		private WeldingProcessVM weldingProcessVM;

		public ParameterVMMetalGasEditorUCProvider(FrameworkElement parent, ParameterVM parameterVM, WeldingProcessVM weldingProcessVM, DocumentSettings documentSettings)
		{
			this.parent = parent;
			this.parameterVM = parameterVM;
			this.weldingProcessVM = weldingProcessVM;
			this.documentSettings = documentSettings;
		}

		public override EditorBaseUC GetEditor()
		{
			return new ParameterVMMetalGasEditorUC(parent, parameterVM, weldingProcessVM, documentSettings);
		}
	}
}
