using System;
using System.Globalization;
using System.Windows.Data;

namespace braraVio.Search.Application
{
    /// <summary>
    /// Shows a date of a result row as a date, with the time only where it has one; other values
    /// pass unchanged.
    /// </summary>
    public class DateConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is DateTime date)
            {
                return date.TimeOfDay == TimeSpan.Zero ? date.ToString("d", culture) : date.ToString("g", culture);
            }
            return value;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotSupportedException();
        }
    }
}
