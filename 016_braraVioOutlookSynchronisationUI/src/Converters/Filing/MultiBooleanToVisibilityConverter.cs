/*
 * Combines several bound booleans into a Visibility. The parameter "||" ORs them, and any other
 * parameter or none ANDs them. A true result gives Visible.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
    public sealed class MultiBooleanToVisibilityConverter : IMultiValueConverter
    {
        public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            var s = parameter as string;

            // If any binding has no value yet, the element is collapsed before the bool casts are
            // reached.
            if (values.FirstOrDefault(x => x == DependencyProperty.UnsetValue) != null)
            {
                return Visibility.Collapsed;
            }

            // Example: [true, false] gives Visible with "||" and Collapsed otherwise; every value
            // must be a bool, and an empty array makes the unseeded Aggregate throw.
            var result =
            s == "||"
            ? values.Select(x => (bool)x).Aggregate((c, n) => c || n)
            : values.Select(x => (bool)x).Aggregate((c, n) => c && n);

            return result ? Visibility.Visible : Visibility.Collapsed;
        }

        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture)
        {
            // Returning null means the bindings cannot write back to their sources.
            return null;
        }
    }
}
