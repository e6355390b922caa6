/*
 * Maps a boolean to visibility; null counts as false. With parameter "!" the mapping is inverted,
 * so false gives Visible and true gives Collapsed.
 */
using System;
using System.Windows;
using System.Windows.Data;

namespace braraVio.ePost.Filing.Converters
{
	[ValueConversion(typeof(Boolean), typeof(Visibility))]
	public sealed class BooleanToVisibilityConverter : IValueConverter
	{

		public Object Convert(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			var isNotValue = value == null || !(Boolean) value;
			return parameter is String && (String) parameter == "!"
				       ? isNotValue ? Visibility.Visible : Visibility.Collapsed
				       : isNotValue ? Visibility.Collapsed : Visibility.Visible;
		}

		public Object ConvertBack(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			return Binding.DoNothing;
		}
	}
}
