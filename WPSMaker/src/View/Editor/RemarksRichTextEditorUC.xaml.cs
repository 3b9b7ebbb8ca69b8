/*
 * Edits remarks in a RichTextBox that is loaded from RemarksVM.RichXAMLText and sized to follow
 * the parent's width. When the editor is disabled, it writes the box's content back into the view
 * model before the base class finishes.
 */
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;
using WPSMaker.ViewModel;

namespace WPSMaker.View.Editor
{
	public partial class RemarksRichTextEditorUC : EditorBaseUC
	{
		private RichTextBox remarksRichTextBox;

		private RemarksVM remarksVM;

		public RemarksRichTextEditorUC(FrameworkElement parent, RemarksVM remarksVM)
			: base(parent)
		{
			InitializeComponent();

			// Binding Width to the parent's ActualWidth keeps the editor as wide as the element it
			// sits in whenever that element resizes.
			Binding binding = new Binding();
			binding.Path = new PropertyPath("ActualWidth");
			binding.Source = parent;
			SetBinding(FrameworkElement.WidthProperty, binding);

			this.remarksVM = remarksVM;
			remarksRichTextBox = new RichTextBox();

			RemarksRichTextUC.LoadXamlInRichTextBox(remarksRichTextBox, remarksVM.RichXAMLText);

			Root.Children.Add(remarksRichTextBox);
		}

		public override bool Disable()
		{
			TextRange textRange = new TextRange(remarksRichTextBox.Document.ContentStart, remarksRichTextBox.Document.ContentEnd);
			using (MemoryStream memoryStream = new MemoryStream())
			{
				textRange.Save(memoryStream, DataFormats.Rtf, true);

				using (StreamReader streamReader = new StreamReader(memoryStream))
				{
					// Save leaves the stream positioned at its end, so without rewinding,
					// ReadToEnd would return an empty string.
					memoryStream.Seek(0, SeekOrigin.Begin);
					remarksVM.RichXAMLText = streamReader.ReadToEnd();
				}
			}
			remarksVM.RichTextLength = textRange.Text.Length;
			remarksVM.RaisePropertyChanged("RichXAMLText");
			return base.Disable();
		}

		protected override void GetFocus()
		{
			remarksRichTextBox.Focus();
			remarksRichTextBox.CaretPosition = remarksRichTextBox.CaretPosition.DocumentEnd;
		}
	}
}
