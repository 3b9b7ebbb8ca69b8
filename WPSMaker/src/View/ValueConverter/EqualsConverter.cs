using System;
using System.Globalization;
using System.Windows.Data;

namespace WPSMaker.View.ValueConverter
{
    /// <summary>
    /// True when the bound value equals the parameter; checks a radio button for an enum value
    /// (one way).
    /// </summary>
    public class EqualsConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Equals(value, parameter);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Binding.DoNothing;
        }
    }
}
