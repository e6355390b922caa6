/*
 * Decides whether a repeat-related element is shown. Daily, Weekly, Monthly and Yearly give
 * Visible, while OnWeekdays, EveryMWF, EveryTT and any other value give Collapsed.
 */
using System;
using System.Windows;
using System.Windows.Data;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(RepeatType), typeof(Visibility))]
    public class RepeatTypeToVisibilityValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // There is no null check, so a null value throws when unboxed.
            switch ((RepeatType)value)
            {
                case RepeatType.Daily:
                    return Visibility.Visible;
                case RepeatType.OnWeekdays:
                    // Collapsed rather than Hidden, so the element also gives up its layout space.
                    return Visibility.Collapsed;
                case RepeatType.EveryMWF:
                    return Visibility.Collapsed;
                case RepeatType.EveryTT:
                    return Visibility.Collapsed;
                case RepeatType.Weekly:
                    return Visibility.Visible;
                case RepeatType.Monthly:
                    return Visibility.Visible;
                case RepeatType.Yearly:
                    return Visibility.Visible;
                default:
                    // Undefined enum values are hidden as well.
                    return Visibility.Collapsed;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}
