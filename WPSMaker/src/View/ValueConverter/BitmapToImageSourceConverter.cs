/*
 * Lets a WPF binding show a System.Drawing.Bitmap by handing it to ImageUtil.ConvertFromBitmap, in
 * one direction only.
 */
using System;
using System.Drawing;
using System.Windows.Data;
using WPSMaker.Util;

namespace WPSMaker.View.ValueConverter
{
    /// <summary>
    /// Shows a System.Drawing.Bitmap in a WPF Image; null stays null.
    /// </summary>
    class BitmapToImageSourceConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A value that is not a Bitmap reaches ImageUtil as null, because the as cast does not
            // throw.
            return ImageUtil.ConvertFromBitmap(value as Bitmap);
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A binding that writes back through this converter throws here.
            throw new NotSupportedException();
        }
    }
}
