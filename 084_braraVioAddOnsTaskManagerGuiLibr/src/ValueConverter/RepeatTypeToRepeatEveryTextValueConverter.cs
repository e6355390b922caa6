/*
 * Supplies the unit label shown after a repeat interval, mapping the four interval-style repeat
 * types to localized day, week, month or year text.
 */
using System;
using System.Windows.Data;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(RepeatType), typeof(string))]
    public class RepeatTypeToRepeatEveryTextValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The value is unboxed without a null check, so null throws here.
            switch ((RepeatType)value)
            {
                case RepeatType.Daily:
                    return Strings.Label_Day_s;
                case RepeatType.Weekly:
                    return Strings.Label_week_s;
                case RepeatType.Monthly:
                    return Strings.Label_month_s;
                case RepeatType.Yearly:
                    return Strings.Label_year_s;
                // OnWeekdays, EveryMWF, EveryTT and any other value end with empty text. The four
                // labelled types are the same ones RepeatTypeToVisibilityValueConverter makes
                // Visible.
                default:
                    break;
            }
            return string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}
