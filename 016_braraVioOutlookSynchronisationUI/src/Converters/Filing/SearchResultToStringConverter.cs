/*
 * Turns a search's result list into the German ending of the result sentence. A value that is not
 * a list, or an empty list, yields the no-result phrase, one entry yields the single-result
 * phrase, and more entries yield a phrase with the count. Only one-way binding is supported.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Linq;
using System.Resources;
using System.Windows.Data;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.Common.Exceptions;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Converters.Filing
{
  [ValueConversion(typeof(IEnumerable<IRecordInfo<GroupInfo>>), typeof(string))]
  public sealed class SearchResultToStringConverter : IValueConverter
  {
    #region IValueConverter implementation

    public object Convert
      (object value,
       Type targetType,
       object parameter,
       CultureInfo culture)
    {
      if (!(value is IEnumerable<IRecordInfo<GroupInfo>> enumerable))
      {
        return "führte zu keinem Ergebnis.";
      }

      // Reuses the input if it is already an array; otherwise it materialises it once, so the
      // counts below do not enumerate the source again.
      var entries = enumerable as IRecordInfo<GroupInfo>[] ?? enumerable.ToArray();
      if (!entries.Any()) return "führte zu keinem Ergebnis.";

      // For example, three records format as "führte zu 3 Ergebnissen."
      return entries.Count() == 1
        ? "führte zu einem Ergebnis"
        : string.Format("führte zu {0} Ergebnissen.", entries.Count());
    }

    public object ConvertBack
      (object value,
       Type targetType,
       object parameter,
       CultureInfo culture)
    {
      // ConvertBack not applicable.
      return Binding.DoNothing;
    }

    #endregion IValueConverter implementation
  }
}
