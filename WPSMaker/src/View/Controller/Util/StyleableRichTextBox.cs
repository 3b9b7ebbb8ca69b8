/*
 * A rich text box that starts read-only, with a transparent border set to the shared
 * editable-border thickness.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;

namespace WPSMaker.View.Controller.Util
{
    public class StyleableRichTextBox : RichTextBox
    {
        public StyleableRichTextBox()
            : base()
        {
            this.BorderThickness = WPSCommon.Util.ResourceValues.Table.EDITABLE_BORDER_THICKNESS;
            this.BorderBrush = Brushes.Transparent;
            this.IsReadOnly = true;
        }
    }
}
