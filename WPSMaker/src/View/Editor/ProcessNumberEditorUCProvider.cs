/*
 * Stores the document actions, the layer and the parent element, and creates a new
 * ProcessNumberEditorUC from them on each GetEditor call. The editor's constructor takes them in
 * layer, parent, actions order.
 */
using System.Windows;
using WPSMaker.Domain.Interface;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
	public class ProcessNumberEditorUCProvider : EditorBaseUCProvider
	{
		private LayerVM layerVM;

		private FrameworkElement parent;

		private IWpsDocumentActions wpsDocActions;

		public ProcessNumberEditorUCProvider(IWpsDocumentActions wpsDocActions, LayerVM layerVM, FrameworkElement parent)
		{
			this.parent = parent;
			this.layerVM = layerVM;
			this.wpsDocActions = wpsDocActions;
		}

		public override EditorBaseUC GetEditor()
		{
			return new ProcessNumberEditorUC(layerVM, parent, wpsDocActions);
		}
	}
}
