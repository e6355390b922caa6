/*
 * Colors task text by status: completed tasks are drawn in light gray, and every other status in
 * black.
 */
using System;
using System.Windows.Data;
using System.Windows.Media;
using braraVio.AddOns.TaskManager.Model;

namespace braraVio.AddOns.TaskManager.Gui.Library.ValueConverter
{
    [ValueConversion(typeof(Status), typeof(System.Windows.Media.Brushes))]
    public class StatusColorValueConverter : IValueConverter
    {
		public object Convert(object values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
		{
            // The value is unboxed directly, so null throws. The returned brushes are the shared
            // frozen instances from Brushes.
            if ((Status)values == Status.Complete)
			{
				return Brushes.LightGray;
			}
			return Brushes.Black;
		}

		public object ConvertBack(object value, Type targetTypes, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
    }
}
