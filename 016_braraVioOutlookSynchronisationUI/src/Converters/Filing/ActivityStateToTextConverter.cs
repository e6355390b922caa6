/*
 * Maps an ActivityState to a German status line for display. NothingToDo and any state without its
 * own case give an empty string, and ConvertBack leaves the source unchanged.
 */
using System;
using System.Windows.Data;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
    /// <summary>
    /// Converts a ActivityState value to a display text.
    /// </summary>
    [ValueConversion(typeof(ActivityState), typeof(String))]
    public sealed class ActivityStateToTextConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // A null value or one that is not an ActivityState fails at this unboxing cast instead
            // of falling back to empty text.
            var state = (ActivityState)value;

            switch (state)
            {
                case ActivityState.NothingToDo:
                    return string.Empty;

                case ActivityState.NotConnected:
                    return "Es besteht keine Verbindung zur Datenbank ...";
                case ActivityState.Connecting:
                    return "Verbindung zur Datenbank wird hergestellt ...";
                case ActivityState.Searching:
                    return "Datenbank wird durchsucht ...";
            }

            // Reached by any state that has no case in the switch, so such states show no text.
            return string.Empty;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return Binding.DoNothing;
        }
    }
}
