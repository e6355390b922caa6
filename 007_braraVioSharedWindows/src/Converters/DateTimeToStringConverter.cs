/*
 * Formats a bound DateTime or TimeSpan as text, using the binding parameter as the format string
 * when it is a non-empty string; other values become an empty string.
 */
using System;
using System.Windows.Data;

namespace braraVio.Shared.Windows.Converters
{
    public class DateTimeToStringConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Each cast gives null unless the boxed value is that exact type, so at most one
            // branch runs.
            var dtValue = value as DateTime?;
            var tsValue = value as TimeSpan?;

            if (dtValue != null)
                return dtValue.Value.ToString(String.IsNullOrEmpty(parameter as string) ? "yyyy-MM-dd HH:mm" : (string)parameter, culture);
            if (tsValue != null)
                return tsValue.Value.ToString(String.IsNullOrEmpty(parameter as string) ? "dd\\ hh\\:mm\\:ss" : (string)parameter, culture);

            return String.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
