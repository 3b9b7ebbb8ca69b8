using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using WPSMaker.Util;

namespace WPSMaker.View.ValueConverter
{
    /// <summary>
    /// Shows an angle held in radians as degrees text, and reads degrees text back as radians;
    /// text that is not a number is refused.
    /// </summary>
    public class RadToDegreeConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            return Math.Round(AngleOperations.RadToDegree(System.Convert.ToDouble(value)), 6).ToString(culture);
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            double degree;
            if (double.TryParse(value as string, NumberStyles.Float, culture, out degree))
            {
                return AngleOperations.DegreeToRad(degree);
            }
            return DependencyProperty.UnsetValue;
        }
    }
}
