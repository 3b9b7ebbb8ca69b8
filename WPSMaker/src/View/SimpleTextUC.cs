using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using WPSMaker.View.Editor;
using WPSMaker.View.Styling;
using Table = WPSCommon.Util.ResourceValues.Table;

namespace WPSMaker.View
{
    /// <summary>
    /// A text cell of the page. With an EditorProvider it is editable: it is tinted, framed under
    /// the mouse, and a click or the keyboard focus opens the in-place editor over it. The cell
    /// styles reach its text through the IText* interfaces.
    /// </summary>
    public class SimpleTextUC : UserControl, ITextAlignment, ITextFontFamily, ITextFontSize, ITextFontWeight,
        ITextForeground, ITextPadding, ITextVerticalAlignment
    {
        public static readonly DependencyProperty TextProperty =
            DependencyProperty.Register("Text", typeof(string), typeof(SimpleTextUC),
                new PropertyMetadata(null, (d, e) => ((SimpleTextUC)d).textBlock.Text = (string)e.NewValue));

        private readonly TextBlock textBlock;
        private readonly bool isPrinting;
        private readonly bool useDarkFieldHighlightColor;
        private EditorBaseUCProvider editorProvider;

        public SimpleTextUC(bool isPrinting, bool useDarkFieldHighlightColor, TextAlignment textAlignment = TextAlignment.Center)
        {
            this.isPrinting = isPrinting;
            this.useDarkFieldHighlightColor = useDarkFieldHighlightColor;

            textBlock = new TextBlock { TextWrapping = TextWrapping.Wrap, TextAlignment = textAlignment };
            Content = textBlock;
            FocusVisualStyle = null;

            // A click on the cell that still holds the focus opens the editor at once; any other
            // click moves the focus here, which opens it.
            MouseLeftButtonUp += (s, e) =>
            {
                if (IsKeyboardFocused) OpenEditor(); else Focus();
            };
            // Tag is true while an editor hands the focus back to its cell on its way to the next
            // one; the cell then opens no editor again.
            GotKeyboardFocus += (s, e) =>
            {
                if (!true.Equals(Tag)) OpenEditor();
            };
            MouseEnter += (s, e) => { if (EditorProvider != null) OverlayManager.DisplayHighlight(this); };
            MouseLeave += (s, e) => OverlayManager.RemoveHighlights();
        }

        private void OpenEditor()
        {
            if (EditorProvider != null && !isPrinting)
            {
                OverlayManager.DisplayEditor(this, EditorProvider.GetEditor());
            }
        }

        /// <summary>
        /// Null leaves the cell read-only.
        /// </summary>
        public EditorBaseUCProvider EditorProvider
        {
            get { return editorProvider; }
            set
            {
                editorProvider = value;
                Focusable = value != null;
                // The print shows no editing tint.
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

        TextAlignment ITextAlignment.TextAlignment
        {
            set { textBlock.TextAlignment = value; }
        }

        public FontFamily TextFontFamily
        {
            set { textBlock.FontFamily = value; }
        }

        public double TextFontSize
        {
            set { textBlock.FontSize = value; }
        }

        public FontWeight TextFontWeight
        {
            set { textBlock.FontWeight = value; }
        }

        public Brush TextForeground
        {
            set { textBlock.Foreground = value; }
        }

        public Thickness TextPadding
        {
            set { textBlock.Padding = value; }
        }

        public VerticalAlignment TextVerticalAlignment
        {
            set { textBlock.VerticalAlignment = value; }
        }
    }
}
