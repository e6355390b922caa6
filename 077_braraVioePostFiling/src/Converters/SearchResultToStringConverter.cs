/*
 * Builds the German tail of a search summary from the result count: null or an empty sequence
 * gives the no-result text, one record gives the singular text, and three records give "führte zu
 * 3 Ergebnissen.".
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;
using braraVio.ePost.Filing.Models;

namespace braraVio.ePost.Filing.Converters
{
	[ValueConversion(typeof(IEnumerable<RecordInfo>), typeof(String))]
	public sealed class SearchResultToStringConverter : IValueConverter
	{
		public Object Convert(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			var records = value as IEnumerable<RecordInfo>;
			if (records == null)
			{
				return "führte zu keinem Ergebnis.";
			}

			// The sequence is materialised once so counting does not enumerate it again.
			var recordArray = records as RecordInfo[] ?? records.ToArray();
			if (!recordArray.Any())
			{
				return "führte zu keinem Ergebnis.";
			}

			return recordArray.Count() == 1
				       ? "führte zu einem Ergebnis"
				       : String.Format("führte zu {0} Ergebnissen.", recordArray.Count());
		}

		public Object ConvertBack(Object value, Type targetType, Object parameter, System.Globalization.CultureInfo culture)
		{
			return Binding.DoNothing;
		}
	}
}
