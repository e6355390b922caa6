/*
 * Shifts negative day filters by one between source and target, while zero and positive values
 * pass through unchanged. Source -3 becomes target -2, and -2 goes back to -3.
 */
using System;
using System.Windows.Data;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(int), typeof(int))]
    class UpcomingTasksFilterValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var daysFilter = (int)value;
            // Source -1 maps to target 0.
            return daysFilter >= 0 ? daysFilter : daysFilter + 1;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var daysFilter = System.Convert.ToInt32(value);
            // Target 0 maps back to -1, not 0. Convert.ToInt32 also accepts values such as a
            // double, rounding them to the nearest integer.
            return daysFilter > 0 ? daysFilter : daysFilter - 1;
        }
    }
}
