/*
 * Turns a CultureInfo into compact text that a browser script can read. The text covers the
 * culture's names, its date and time format and its number format. ToJson writes the fields in a
 * fixed order through one JsonTextWriter. It calls ShortDateExpression to add a pattern for
 * matching digits, built from the culture's short date pattern and date separator. Neither method
 * keeps state; each call builds its own StringBuilder.
 */
namespace braraVio.Web.ComponentModel
{
    using System;
    using System.Globalization;
    using System.Text;
    using Common.Extensions;
    using Newtonsoft.Json;

    public static class CultureInfoExtensions
    {
        /// <summary>
        /// Builds one nested object holding top-level names, a DateTimeFormat object and a
        /// NumberFormat object. Every property is written explicitly, so adding a field means
        /// adding a name/value pair here.
        /// </summary>
        public static string ToJson(this CultureInfo self)
        {
            var stringBuilder = new StringBuilder();
            // The writer sits on a StringWriter over the StringBuilder, so the text accumulates in
            // the builder that is returned.
            using (var sw = new JsonTextWriter(new System.IO.StringWriter(stringBuilder)))
            {
                sw.Formatting = Formatting.None;
                // With QuoteName off, property names come out bare, as in {Name:"en-US",...}. The
                // result is a JavaScript object literal rather than strict JSON, and JSON.parse
                // would reject it.
                sw.QuoteName = false;

                sw.WriteStartObject();
                sw.WritePropertyName("DisplayName");
                sw.WriteValue(self.DisplayName);
                sw.WritePropertyName("Name");
                sw.WriteValue(self.Name);
                sw.WritePropertyName("NativeName");
                sw.WriteValue(self.NativeName);
                sw.WritePropertyName("TwoLetterISOLanguageName");
                sw.WriteValue(self.TwoLetterISOLanguageName);

                sw.WritePropertyName("DateTimeFormat");
                sw.WriteStartObject();
                sw.WritePropertyName("AbbreviatedDayNames");
                sw.WriteStartArray();
                // Array values are written one by one between start and end markers; DayNames and
                // AbbreviatedDayNames give seven entries each.
                foreach (var e in self.DateTimeFormat.AbbreviatedDayNames)
                    sw.WriteValue(e);
                sw.WriteEndArray();
                sw.WritePropertyName("AbbreviatedMonthNames");
                sw.WriteStartArray();
                // .NET month name arrays hold 13 entries, the last normally empty, so this array
                // and MonthNames each carry 13 items.
                foreach (var e in self.DateTimeFormat.AbbreviatedMonthNames)
                    sw.WriteValue(e);
                sw.WriteEndArray();
                sw.WritePropertyName("AMDesignator");
                sw.WriteValue(self.DateTimeFormat.AMDesignator);
                sw.WritePropertyName("DateSeparator");
                sw.WriteValue(self.DateTimeFormat.DateSeparator);
                sw.WritePropertyName("DayNames");
                sw.WriteStartArray();
                foreach (var e in self.DateTimeFormat.DayNames)
                    sw.WriteValue(e);
                sw.WriteEndArray();
                sw.WritePropertyName("FullDateTimePattern");
                // Pattern strings pass through the Remove extension with a single-quote argument
                // before writing; names, designators and separators are written as they are.
                sw.WriteValue(self.DateTimeFormat.FullDateTimePattern.Remove("'"));
                sw.WritePropertyName("LongDatePattern");
                sw.WriteValue(self.DateTimeFormat.LongDatePattern.Remove("'"));
                sw.WritePropertyName("LongTimePattern");
                sw.WriteValue(self.DateTimeFormat.LongTimePattern.Remove("'"));
                sw.WritePropertyName("MonthDayPattern");
                sw.WriteValue(self.DateTimeFormat.MonthDayPattern.Remove("'"));
                sw.WritePropertyName("MonthNames");
                sw.WriteStartArray();
                foreach (var e in self.DateTimeFormat.MonthNames)
                    sw.WriteValue(e);
                sw.WriteEndArray();
                sw.WritePropertyName("PMDesignator");
                sw.WriteValue(self.DateTimeFormat.PMDesignator);
                sw.WritePropertyName("ShortDatePattern");
                sw.WriteValue(self.DateTimeFormat.ShortDatePattern.Remove("'"));
                sw.WritePropertyName("ShortDateExpression");
                // Adds the digit-matching pattern built from the short date pattern. The writer
                // escapes its backslashes, so each one appears doubled in the output text.
                sw.WriteValue(self.ShortDateExpression());
                sw.WritePropertyName("ShortTimePattern");
                sw.WriteValue(self.DateTimeFormat.ShortTimePattern.Remove("'"));
                sw.WritePropertyName("SortableDateTimePattern");
                sw.WriteValue(self.DateTimeFormat.SortableDateTimePattern.Remove("'"));
                sw.WritePropertyName("TimeSeparator");
                sw.WriteValue(self.DateTimeFormat.TimeSeparator);
                sw.WritePropertyName("UniversalSortableDateTimePattern");
                sw.WriteValue(self.DateTimeFormat.UniversalSortableDateTimePattern.Remove("'"));
                sw.WritePropertyName("YearMonthPattern");
                sw.WriteValue(self.DateTimeFormat.YearMonthPattern.Remove("'"));
                sw.WriteEndObject();

                sw.WritePropertyName("NumberFormat");
                sw.WriteStartObject();
                sw.WritePropertyName("CurrencyDecimalDigits");
                sw.WriteValue(self.NumberFormat.CurrencyDecimalDigits);
                sw.WritePropertyName("CurrencyDecimalSeparator");
                sw.WriteValue(self.NumberFormat.CurrencyDecimalSeparator);
                sw.WritePropertyName("CurrencyGroupSeparator");
                sw.WriteValue(self.NumberFormat.CurrencyGroupSeparator);
                sw.WritePropertyName("CurrencyGroupSizes");
                sw.WriteStartArray();
                // Group sizes go out as integer arrays; a value of [3] groups digits in threes.
                foreach (var e in self.NumberFormat.CurrencyGroupSizes)
                    sw.WriteValue(e);
                sw.WriteEndArray();
                sw.WritePropertyName("CurrencyNegativePattern");
                // The pattern properties are written as raw integer codes, not as formatted
                // examples, so the reader must map each code itself.
                sw.WriteValue(self.NumberFormat.CurrencyNegativePattern);
                sw.WritePropertyName("CurrencyPositivePattern");
                sw.WriteValue(self.NumberFormat.CurrencyPositivePattern);
                sw.WritePropertyName("CurrencySymbol");
                sw.WriteValue(self.NumberFormat.CurrencySymbol);
                sw.WritePropertyName("NegativeSign");
                sw.WriteValue(self.NumberFormat.NegativeSign);
                sw.WritePropertyName("NumberDecimalDigits");
                sw.WriteValue(self.NumberFormat.NumberDecimalDigits);
                sw.WritePropertyName("NumberDecimalSeparator");
                sw.WriteValue(self.NumberFormat.NumberDecimalSeparator);
                sw.WritePropertyName("NumberGroupSeparator");
                sw.WriteValue(self.NumberFormat.NumberGroupSeparator);
                sw.WritePropertyName("NumberGroupSizes");
                sw.WriteStartArray();
                foreach (var e in self.NumberFormat.NumberGroupSizes)
                    sw.WriteValue(e);
                sw.WriteEndArray();
                sw.WritePropertyName("NumberNegativePattern");
                sw.WriteValue(self.NumberFormat.NumberNegativePattern);
                sw.WritePropertyName("PercentDecimalDigits");
                sw.WriteValue(self.NumberFormat.PercentDecimalDigits);
                sw.WritePropertyName("PercentDecimalSeparator");
                sw.WriteValue(self.NumberFormat.PercentDecimalSeparator);
                sw.WritePropertyName("PercentGroupSeparator");
                sw.WriteValue(self.NumberFormat.PercentGroupSeparator);
                sw.WritePropertyName("PercentGroupSizes");
                sw.WriteStartArray();
                foreach (var e in self.NumberFormat.PercentGroupSizes)
                    sw.WriteValue(e);
                sw.WriteEndArray();
                sw.WritePropertyName("PercentNegativePattern");
                sw.WriteValue(self.NumberFormat.PercentNegativePattern);
                sw.WritePropertyName("PercentPositivePattern");
                sw.WriteValue(self.NumberFormat.PercentPositivePattern);
                sw.WritePropertyName("PercentSymbol");
                sw.WriteValue(self.NumberFormat.PercentSymbol);
                sw.WritePropertyName("PerMilleSymbol");
                sw.WriteValue(self.NumberFormat.PerMilleSymbol);
                sw.WritePropertyName("PositiveSign");
                sw.WriteValue(self.NumberFormat.PositiveSign);
                sw.WriteEndObject();

                // Closes the outermost object; the nested DateTimeFormat and NumberFormat objects
                // are already closed explicitly.
                sw.WriteEnd();

                // Returned inside the using block; disposing the writer afterwards does not change
                // the string already taken.
                return stringBuilder.ToString();
            }
        }

        /// <summary>
        /// Builds a regular expression from the short date pattern, with one capture group per date
        /// part.
        /// </summary>
        public static string ShortDateExpression(this CultureInfo self)
        {
            // Splits on every character of the separator. For a pattern "dd.MM.yyyy" with
            // separator "." this gives "dd", "MM" and "yyyy".
            var values = self.DateTimeFormat.ShortDatePattern.Split(self.DateTimeFormat.DateSeparator.ToCharArray());
            var sb = new StringBuilder();
            foreach ( var v in values)
            {
                // Adds a backslash-escaped separator between groups but not before the first, so
                // "." becomes "\." in the expression.
                if (sb.Length > 0)
                {
                    sb.AppendFormat("\\{0}", self.DateTimeFormat.DateSeparator);
                }

                // Only the first character of each segment decides the case. Each segment must be
                // non-empty, or v[0] throws IndexOutOfRangeException.
                switch (v[0])
                {
                    case 'M':
                    case 'd':
                    case 'y':
                        {
                            // The doubled braces are literal braces in the format. A segment
                            // "yyyy" gives (\d{1,4}), and "dd" gives (\d{1,2}).
                            sb.AppendFormat("(\\d{{1,{0}}})", v.Length);
                            break;
                        }
                    default:
                        // Any segment not starting with M, d or y becomes this fixed group.
                        sb.Append("(\\.+)");
                        break;
                }
            }

            // For "dd.MM.yyyy" the result is (\d{1,2})\.(\d{1,2})\.(\d{1,4}).
            return sb.ToString();
        }
    }
}
