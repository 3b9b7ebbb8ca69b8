/*
 * Keeps a RemarksVM and a parent element and creates a new RemarksRichTextEditorUC from them
 * whenever GetEditor is called, passing parent first as that constructor expects.
 */
using System.Windows;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
	public class RemarksRichTextEditorUCProvider : EditorBaseUCProvider
	{
		private FrameworkElement parent;

		private RemarksVM remarksVM;

		public RemarksRichTextEditorUCProvider(RemarksVM remarksVM, FrameworkElement parent)
		{
			this.parent = parent;
			this.remarksVM = remarksVM;
		}

		public override EditorBaseUC GetEditor()
		{
			return new RemarksRichTextEditorUC(parent, remarksVM);
		}
	}
}
