/*
 * Holds a ParameterVM and a parent element and builds a new TungstenElectrodeEditorUC from them on
 * each GetEditor call, passing the parameter first.
 */
using System.Windows;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
	public class TungstenElectrodeEditorUCProvider : EditorBaseUCProvider
	{
		private ParameterVM parameterVM;

		private FrameworkElement parent;

		public TungstenElectrodeEditorUCProvider(ParameterVM parameterVM, FrameworkElement parent)
		{
			this.parent = parent;
			this.parameterVM = parameterVM;
		}

		public override EditorBaseUC GetEditor()
		{
			return new TungstenElectrodeEditorUC(parameterVM, parent);
		}
	}
}
