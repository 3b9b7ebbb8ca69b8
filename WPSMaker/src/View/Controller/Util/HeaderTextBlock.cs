/*
 * A wrapping, transparent header TextBlock that hyphenates its text again whenever its width
 * changes. The original text is kept apart because Text is overwritten with the hyphenated result.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using WPSCommon.Util.Localization;
using WPSMaker.View.Styling;

namespace WPSMaker.View.Controller.Util {
    public class HeaderTextBlock : TextBlock, ITextFontSize, ITextPadding, ITextAlignment {
        /// <summary>
        /// Unhyphenated source text; each pass hyphenates from this copy, so hyphens from an
        /// earlier width do not pile up.
        /// </summary>
        private string annotatedText;
        private Size oldSize;
        public HeaderTextBlock(string Text) {
            Background = Brushes.Transparent;
            TextWrapping = TextWrapping.Wrap;
            this.Text = Text;
            annotatedText = Text;

            this.SizeChanged += (s, e) => {
                // Height-only changes keep the current hyphenation.
                if (e.NewSize.Width == oldSize.Width) {
                    return;
                }
                // The left padding is subtracted twice, which assumes the right padding is the
                // same.
                var hypenator = new Hyphenator(this, e.NewSize.Width - TextPadding.Left * 2);
                this.Text = hypenator.Hyphenate(annotatedText);
                oldSize = e.NewSize;
            };
        }

        /// <summary>
        /// Explicit interface implementation, so the alignment can be set through ITextAlignment
        /// but not read back through it.
        /// </summary>
        TextAlignment ITextAlignment.TextAlignment {
            set { TextAlignment = value; }
        }

        public double TextFontSize {
            get { return FontSize; }
            set { FontSize = value; }
        }

        public Thickness TextPadding {
            get { return Padding; }
            set { Padding = value; }
        }
    }
}
