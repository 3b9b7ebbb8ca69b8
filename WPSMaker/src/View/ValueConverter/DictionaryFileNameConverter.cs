/*
 * Converts a file path into a localized display name for a binding by dropping the folder and
 * extension and looking up the remaining name in the UI localizer.
 */
using System;
using System.Windows;
using System.Windows.Data;
using WPSCommon.Util;
using WPSCommon.Util.Localization;
using System.IO;

namespace WPSMaker.View.ValueConverter
{
    class DictionaryFileNameConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Hard cast: a non-string value throws.
            string name = (string)value;
            return UILocalizer.Instance.Localize(Path.GetFileNameWithoutExtension(name));
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Converting back is not supported, so bindings using this converter must be one-way.
            throw new NotSupportedException();
        }
    }
}
