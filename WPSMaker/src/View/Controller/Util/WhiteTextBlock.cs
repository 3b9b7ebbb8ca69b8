/*
 * A TextBlock with a white background and wrapped text that exposes its font size, padding and
 * alignment through three styling interfaces. Code that styles text can then set these values
 * without knowing the concrete control. Each interface member only forwards to the matching
 * inherited TextBlock property.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using WPSMaker.View.Styling;

namespace WPSMaker.View.Controller.Util
{
    public class WhiteTextBlock : TextBlock, ITextFontSize, ITextPadding, ITextAlignment
    {
        // --------------------------------------------------
        // Constructors
        // --------------------------------------------------
        public WhiteTextBlock()
        {
            Background = Brushes.White;
            TextWrapping = TextWrapping.Wrap;
        }

        // --------------------------------------------------
        // ITextFontSize
        // --------------------------------------------------
        public double TextFontSize
        {
            get { return FontSize; }
            set { FontSize = value; }
        }

        // --------------------------------------------------
        // ITextPadding
        // --------------------------------------------------
        public Thickness TextPadding
        {
            get { return Padding; }
            set { Padding = value; }
        }

        // --------------------------------------------------
        // ITextAlignment
        // --------------------------------------------------
        TextAlignment ITextAlignment.TextAlignment
        {
            // Explicit implementation with only a setter, so the interface can assign the
            // inherited TextAlignment but cannot read it back.
            set { TextAlignment = value; }
        }
    }
}
