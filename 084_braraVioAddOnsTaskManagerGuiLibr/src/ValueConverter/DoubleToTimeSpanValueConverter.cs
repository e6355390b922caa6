/*
 * Formats a number of hours, held as a double, as short display text such as "2h 30Min".
 * Conversion runs one way only.
 */
using System;
using System.Windows.Data;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(double), typeof(string))]
    public class DoubleToTimeSpanValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Null or a boxed value of any other type, even an int, falls back to "0h".
            if (value == null || value.GetType() != typeof(double))
            {
                return "0h";
            }
            double number = (double)value;
            int hour = (int)Math.Truncate(number);
            // Whole hours come from truncation, and the rounded fractional part gives the minutes:
            // 2.5 gives hour 2 and min Convert.ToInt32(150 - 120) = 30, so the result is "2h
            // 30Min".
            int min = System.Convert.ToInt32((number * 60) - (hour * 60));
            if (hour == 0 && min == 0)
            {
                return "0h";
            }
            if (hour == 0)
            {
                return $"{min} Min";
            }
            if (min == 0)
            {
                return $"{hour}h";
            }
            return $"{hour}h {min}Min";
        }
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}
