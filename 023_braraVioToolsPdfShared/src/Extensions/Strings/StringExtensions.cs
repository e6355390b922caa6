/*
 * Has two string helpers: one joins config path parts by plain concatenation, and one turns a PDF
 * date string into a UTC DateTime, returning DateTime.MinValue on failure.
 */
using System;

namespace braraVio.Tools.Pdf.Shared.Extensions.Strings;

public static class StringExtensions
{
    /// <summary>
    /// No separators are added, so each part must bring its own leading backslash.
    /// </summary>
    public static string GetConfigFile(this string directory, string parameter, string subDirectory = null)
    {
        if (!string.IsNullOrEmpty(subDirectory)) 
            return directory + subDirectory + parameter;
        return directory + parameter;
    }
    public static DateTime ParsePdfDate(this string pdfDate)
    {
        try
        {
            if (string.IsNullOrWhiteSpace(pdfDate))
                return DateTime.MinValue;

            // Strip D: prefix if present
            if (pdfDate.StartsWith("D:"))
                pdfDate = pdfDate[2..];

            // A field is read only when the string is long enough, so a four-digit year alone
            // gives January 1 at midnight.
            int year = pdfDate.Length >= 4 ? int.Parse(pdfDate.Substring(0, 4)) : 1;
            int month = pdfDate.Length >= 6 ? int.Parse(pdfDate.Substring(4, 2)) : 1;
            int day = pdfDate.Length >= 8 ? int.Parse(pdfDate.Substring(6, 2)) : 1;
            int hour = pdfDate.Length >= 10 ? int.Parse(pdfDate.Substring(8, 2)) : 0;
            int minute = pdfDate.Length >= 12 ? int.Parse(pdfDate.Substring(10, 2)) : 0;
            int second = pdfDate.Length >= 14 ? int.Parse(pdfDate.Substring(12, 2)) : 0;

            // Anything after the seconds, such as an offset, is ignored and the result is marked
            // UTC.
            return new DateTime(year, month, day, hour, minute, second, DateTimeKind.Utc);
        }
        catch
        {
            // If parsing fails, return something safe
            return DateTime.MinValue;
        }
    }    
}
