/*
 * Turns a day-count filter into a label: zero means all tasks, and any other count gives the
 * "until" text plus a long-format date counted from today.
 */
using System;
using System.Windows.Data;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(int), typeof(string))]
    public class IntToDateStringValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The value is unboxed directly, so null or a non-int throws.
            int number = (int)value;
            if (number == 0)
            {
                return Strings.UpcomingTasks_All;
            }
            if (number > 0)
            {
                return Strings.UpcomingTasks_Until + DateTime.Now.AddDays(number).Date.ToString("D");
            }
            // Negative counts are moved one day toward today, the same +1 shift
            // UpcomingTasksFilterValueConverter.Convert applies. For example, -3 shows the date
            // two days ago.
            return Strings.UpcomingTasks_Until + DateTime.Now.AddDays(number + 1).Date.ToString("D");
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}
