/*
 * A one-way WPF converter that joins the items of a sequence into one string, using options passed
 * in the converter parameter as key=value pairs separated by '|'.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Data;

namespace braraVio.Shared.Windows.Converters
{
	public class StringListToStringConverter : IValueConverter
	{
		#region IValueConverter Member

		public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
		{
			// Through covariance this matches sequences of reference types such as List<string>,
			// while a List<int> gives an empty string.
			IEnumerable<object> list = value as IEnumerable<object>;
			if (list == null) return string.Empty;
			//Defaults
			string seperator = ",";
			string member = string.Empty;
			if (parameter is string param) {
				// For example, "separator=; |member=Name" trims to "separator=;" and
				// "member=Name". Keys ignore case, and parts without exactly one '=' are skipped.
				var options = from p in param.Split('|')
							where !string.IsNullOrEmpty(p)
							select p.Trim();
				foreach (string option in options) {
					var tuple = option.Split('=');
					if (tuple.Length == 2) {
						switch (tuple[0].ToLowerInvariant()) {
							case "separator":
								seperator = tuple[1];
								break;
							case "member":
								member = tuple[1];
								break;
						}
					}
				}
			}
			//Actual creation of string 
			string outputString = string.Empty;
			// The property is looked up only on the runtime type of the first item, and a null
			// member value adds nothing.
			PropertyInfo memberProperty = !string.IsNullOrEmpty(member) ? list.FirstOrDefault()?.GetType().GetProperty(member) : null;
			foreach (var item in list) {
				if (outputString.Length > 0) {
					outputString += seperator;
				}
				outputString += memberProperty == null ? item.ToString()
				: memberProperty.GetValue(item)?.ToString();
			}
			return outputString;
		}

		public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
		{
			throw new NotSupportedException();
		}

		#endregion
	}
}
