/*
 * Gives the localized name of each repeat type for display. Null becomes an empty string, and a
 * value outside the seven handled members becomes "???". The class is internal and converts one
 * way only.
 */
using System;
using System.Windows.Data;
using braraVio.AddOns.TaskManager.Gui.Library.Resources.Globalization;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(RepeatType), typeof(string))]
    class RepeatTypeToStringValueConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // This guard must come before the unboxing below, because unboxing null into the enum
            // would throw.
            if (value == null)
            {
                return string.Empty;
            }
            // A value that is not a boxed RepeatType can fail this cast and throw.
            switch ((RepeatType)value)
            {
                case RepeatType.Daily:
                    return Strings.RepeatType_Daily;
                case RepeatType.OnWeekdays:
                    return Strings.RepeatType_OnWeekdays;
                case RepeatType.EveryMWF:
                    return Strings.RepeatType_EveryMWF;
                case RepeatType.EveryTT:
                    return Strings.RepeatType_EveryTT;
                case RepeatType.Weekly:
                    return Strings.RepeatType_Weekly;
                case RepeatType.Monthly:
                    return Strings.RepeatType_Monthly;
                case RepeatType.Yearly:
                    return Strings.RepeatType_Yearly;
                default:
                    // Values outside the seven handled members, such as an undefined number cast
                    // to RepeatType, show a visible "???" rather than blank text.
                    return "???";
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}
