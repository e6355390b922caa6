using System;
using System.Linq;
using System.Windows;
using System.Windows.Data;

namespace braraVio.ePost.Filing.Converters
{
	/// <summary>
	/// Combines several bound booleans into one visibility: any unset binding value collapses the
	/// element. Parameter "||" ORs the values, anything else ANDs them; true, false gives Visible
	/// with "||" and Collapsed otherwise. An empty array makes Aggregate throw.
	/// </summary>
	public sealed class MultiBooleanToVisibilityConverter : IMultiValueConverter
	{
		public Object Convert(Object[] values, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			var param = parameter as String;

			var anyUnsetValue = values.FirstOrDefault(x => x == DependencyProperty.UnsetValue);
			if (anyUnsetValue != null)
				return Visibility.Collapsed;

			var selection = param == "||" ? values.Select(x => (Boolean)x).Aggregate((c, n) => c || n) : values.Select(x => (Boolean)x).Aggregate((c, n) => c && n);
			return selection ? Visibility.Visible : Visibility.Collapsed;
		}

		public Object[] ConvertBack(Object value, Type[] targetTypes, Object parameter, System.Globalization.CultureInfo culture)
		{
			return null;
		}
	}
}
