/*
 * Builds the German opening of a search sentence from the searched values. With the parameter
 * "head" it returns the opening phrase; otherwise it returns the distinct values joined by commas,
 * followed by a trailing space.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Data;
using braraVio.Outlook.Synchronisation.Common.Exceptions;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
  [ValueConversion(typeof(IEnumerable<string>), typeof(string))]
  public sealed class SearchValuesToStringConverter
    : IValueConverter
  {
    #region IValueConverter implementation

    public object Convert
      (object value,
       Type targetType,
       object parameter,
       System.Globalization.CultureInfo culture)
    {
      if (!(value is IEnumerable<string> values)) return "Die Suche";

      // The "head" variant only checks whether any values exist, and adds "nach" when there are
      // some.
      if (parameter is string flag && flag == "head")
      {
        return values.Any()
          ? "Die Suche nach"
          : "Die Suche";
      }

      // DefaultIfEmpty turns an empty list into a single null so Aggregate does not throw, and
      // that null then becomes an empty string; for example, "A", "B", "A" gives "A, B ".
      var valueString = values.DefaultIfEmpty()
                          .Distinct()
                          .Aggregate((c, n) => $"{c}, {n}") ?? string.Empty;

      return valueString.Any() ? valueString + " " : string.Empty; // add a space for correct appending
    }

    public object ConvertBack
      (object value,
       Type targetType,
       object parameter,
       System.Globalization.CultureInfo culture)
    {
      // ConvertBack not applicable.
      return Binding.DoNothing;
    }

    #endregion IValueConverter implementation
  }
}
