/*
 * Maps a snooze duration enum to its localized label, covering five minutes up to two weeks. Null
 * and empty strings become empty text before the enum cast is tried, and values without a case
 * also give empty text. The class is internal and converts one way only.
 */
using System;
using System.Windows.Data;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(SnoozeTime), typeof(string))]
    class SnoozeTimeTextValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // This check must come first, because unboxing null into SnoozeTime would throw.
            if (value == null)
            {
                return string.Empty;
            }
            // An empty string is caught here because a string cannot be unboxed into SnoozeTime. A
            // non-empty string still reaches the cast below and throws.
            if (value.GetType() == typeof(string) && string.IsNullOrEmpty((string)value))
            {
                return string.Empty;
            }
            // Each listed member maps one-to-one to a resource string. A SnoozeTime member without
            // a case here falls to the default branch.
            switch ((SnoozeTime)value)
            {
                case SnoozeTime.Minutes_5:
                    return Strings.SnoozeTime_5_Minutes;
                case SnoozeTime.Minutes_10:
                    return Strings.SnoozeTime_10_Minutes;
                case SnoozeTime.Minutes_15:
                    return Strings.SnoozeTime_15_Minutes;
                case SnoozeTime.Minutes_30:
                    return Strings.SnoozeTime_30_Minutes;
                case SnoozeTime.Hour_1:
                    return Strings.SnoozeTime_1_Hour;
                case SnoozeTime.Hour_2:
                    return Strings.SnoozeTime_2_Hours;
                case SnoozeTime.Hour_4:
                    return Strings.SnoozeTime_4_Hours;
                case SnoozeTime.Hour_8:
                    return Strings.SnoozeTime_8_Hours;
                case SnoozeTime.Day_1:
                    return Strings.SnoozeTime_1_Day;
                case SnoozeTime.Day_2:
                    return Strings.SnoozeTime_2_Days;
                case SnoozeTime.Day_3:
                    return Strings.SnoozeTime_3_Days;
                case SnoozeTime.Day_4:
                    return Strings.SnoozeTime_4_Days;
                case SnoozeTime.Week_1:
                    return Strings.SnoozeTime_1_Week;
                case SnoozeTime.Week_2:
                    return Strings.SnoozeTime_2_Weeks;
                default:
                    // Unlisted or undefined values show as blank text, unlike
                    // RepeatTypeToStringValueConverter, which shows "???".
                    return string.Empty;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}
