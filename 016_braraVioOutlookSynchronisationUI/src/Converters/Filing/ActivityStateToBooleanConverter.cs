/*
 * Turns a bound ActivityState into true or false by comparing it with the state name or names
 * given as the converter parameter. A parameter holding "|" is split, and the value matches if it
 * equals any listed state. Values that are not an ActivityState count as true, and ConvertBack
 * leaves the source unchanged.
 */
using System;
using System.Linq;
using System.Windows.Data;
using braraVio.Outlook.Synchronisation.API.Enums.Outlook;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
    /// <summary>
    /// Converts a ActivityState value to a boolean.
    /// </summary>
    [ValueConversion(typeof(ActivityState), typeof(Boolean))]
    public sealed class ActivityStateToBooleanConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Null or any other non-ActivityState value falls through to true, so the bound
            // element stays enabled or shown.
            if (!(value is ActivityState state))
            {
                return true;
            }

            var s = parameter as string;

            if (string.IsNullOrEmpty(s))
            {
                s = string.Empty;
            }

            // A parameter such as "Connecting|Searching" is checked name by name instead of being
            // parsed as one member.
            if (s.Contains("|"))
            {
                return CheckMultipleStates(state, s);
            }

            // Enum.Parse is case-sensitive and throws for a name that is not an ActivityState
            // member.
            var controlState = (ActivityState)Enum.Parse(typeof(ActivityState), s);

            return state == controlState ? true : false;
        }

        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            return Binding.DoNothing;
        }

        /// <summary>
        /// With state Searching and "Connecting|Searching", the result is true; because Select is
        /// lazy, Contains stops parsing names once it finds a match.
        /// </summary>
        private static bool CheckMultipleStates(ActivityState state, string s)
        {
            var states = s.Split('|').Select(x => (ActivityState)Enum.Parse(typeof(ActivityState), x));

            return states.Contains(state) ? true : false;
        }
    }
}
