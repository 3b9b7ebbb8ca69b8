using System.IO;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using WPSMaker.View.Controller.Util;
using WPSMaker.View.Editor;
using WPSMaker.ViewModel;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View
{
    /// <summary>
    /// Shows the remarks read-only; with an EditorProvider a click opens the rich text editor over
    /// it. It follows the remarks' text.
    /// </summary>
    public class RemarksRichTextUC : UserControl
    {
        private readonly StyleableRichTextBox richTextBox;
        private readonly RemarksVM remarksVM;
        private readonly bool isPrinting;
        private readonly bool useDarkFieldHighlightColor;
        private EditorBaseUCProvider editorProvider;

        public RemarksRichTextUC(RemarksVM remarksVM, bool isPrinting, bool useDarkFieldHighlightColor)
        {
            this.remarksVM = remarksVM;
            this.isPrinting = isPrinting;
            this.useDarkFieldHighlightColor = useDarkFieldHighlightColor;

            // The box shows the text only; clicks and focus go to this control.
            richTextBox = new StyleableRichTextBox { IsHitTestVisible = false, Focusable = false, Background = Brushes.Transparent };
            LoadXamlInRichTextBox(richTextBox, remarksVM.RichXAMLText);
            Content = richTextBox;
            FocusVisualStyle = null;

            // The handler is weak, so the view model does not keep the pages of earlier builds.
            System.ComponentModel.PropertyChangedEventManager.AddHandler(remarksVM, RemarksVM_RichXAMLTextChanged, "RichXAMLText");

            MouseLeftButtonUp += (s, e) =>
            {
                if (IsKeyboardFocused) OpenEditor(); else Focus();
            };
            GotKeyboardFocus += (s, e) =>
            {
                if (!true.Equals(Tag)) OpenEditor();
            };
            MouseEnter += (s, e) => { if (EditorProvider != null) OverlayManager.DisplayHighlight(this); };
            MouseLeave += (s, e) => OverlayManager.RemoveHighlights();
        }

        public EditorBaseUCProvider EditorProvider
        {
            get { return editorProvider; }
            set
            {
                editorProvider = value;
                Focusable = value != null;
                if (value != null && !isPrinting)
                {
                    Background = useDarkFieldHighlightColor ? Table.DARK_EDITABLE_TEXT_BACKGROUND : Table.EDITABLE_TEXT_BACKGROUND;
                }
                else
                {
                    Background = Brushes.Transparent;
                }
            }
        }

        /// <summary>
        /// Replaces the box's document by the stored text: RTF (what the editor stores), XAML,
        /// or else plain text. Null or empty leaves the box empty.
        /// </summary>
        public static void LoadXamlInRichTextBox(RichTextBox richTextBox, string text)
        {
            richTextBox.Document = new FlowDocument();
            if (string.IsNullOrEmpty(text))
            {
                return;
            }

            string start = text.TrimStart();
            string format = start.StartsWith("{\\rtf") ? DataFormats.Rtf : start.StartsWith("<") ? DataFormats.Xaml : DataFormats.Text;
            TextRange textRange = new TextRange(richTextBox.Document.ContentStart, richTextBox.Document.ContentEnd);
            try
            {
                using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(text)))
                {
                    textRange.Load(stream, format);
                }
            }
            catch (System.Exception)
            {
                // Text that only looks like RTF or XAML is shown as it is.
                textRange.Text = text;
            }
        }

        private void RemarksVM_RichXAMLTextChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            LoadXamlInRichTextBox(richTextBox, remarksVM.RichXAMLText);
        }

        private void OpenEditor()
        {
            if (EditorProvider != null && !isPrinting)
            {
                OverlayManager.DisplayEditor(this, EditorProvider.GetEditor());
            }
        }
    }
}
