/*
 * Defines shared WPF brushes and sizes for drawing tables and their editable cells. Sizes are in
 * device-independent units.
 */
using System.Windows;
using System.Windows.Media;

namespace WPSCommon.Util.ResourceValues
{
    public static class Table
    {
        public static readonly Brush DARK_EDITABLE_TEXT_BACKGROUND = Brushes.LightGray;
        /// <summary>
        /// Border width around editable cells, the same on all four sides.
        /// </summary>
        public static readonly Thickness EDITABLE_BORDER_THICKNESS = new Thickness ( 1.0 );
        public static readonly Brush EDITABLE_TEXT_BACKGROUND = Brushes.WhiteSmoke;
        public const double TABLE_BORDER_THICKNESS = 1.0;
        /// <summary>
        /// Vertical gap kept between consecutive tables.
        /// </summary>
        public const double VERTICAL_TABLE_MARGIN_THICKNESS = 15.0;
    }
}
