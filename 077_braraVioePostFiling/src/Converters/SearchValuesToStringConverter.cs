/*
 * Builds the search heading or the list of search terms for the summary text.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;

namespace braraVio.ePost.Filing.Converters
{
	[ValueConversion(typeof(IEnumerable<String>), typeof(String))]
	public sealed class SearchValuesToStringConverter : IValueConverter
	{
		public Object Convert(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{

			var searchValues = value as IEnumerable<String>;

			if (searchValues == null)
				return "Die Suche";

			// With parameter "head" only the lead-in changes: no terms give the plain form, any
			// terms add "nach".
			if (parameter is String && (String)parameter == "head")
			{
				return !searchValues.Any() ? "Die Suche" : "Die Suche nach";
			}

			// Duplicates are dropped and the rest joined with commas, e.g. "a", "b", "a" gives "a,
			// b" and then "a, b ". An empty sequence becomes a single null, which Aggregate
			// returns unchanged, so the result is an empty string.
			var searchValuesAsString = searchValues.DefaultIfEmpty().Distinct().Aggregate((c, n) => String.Format("{0}, {1}", c, n));

			if(searchValuesAsString == null || !searchValuesAsString.Any())
				return String.Empty;

			return searchValuesAsString + " ";
		}

		public Object ConvertBack(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			return Binding.DoNothing;
		}
	}
}
