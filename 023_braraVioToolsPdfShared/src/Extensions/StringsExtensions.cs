/*
 * String helpers of the PDF tool: one joins a directory, an optional subfolder and a file name,
 * and one reads a PDF date string (D:YYYYMMDDHHmmSS) into a DateTime.
 */
using System;
using System.IO;

namespace braraVio.Tools.Pdf.Shared.Extensions;

public static class StringsExtensions
{
    /// <summary>
    /// A null or empty subDirectory is left out of the combined path.
    /// </summary>
    public static string GetFilePath(this string directory, string parameter, string subDirectory = null) 
    => string.IsNullOrEmpty(subDirectory) 
        ? Path.Combine(directory, parameter)
        : Path.Combine(directory, subDirectory,  parameter);
    
    /// <summary>
    /// Parses only the fixed-width fields through seconds; any timezone suffix is ignored and the
    /// result is labelled UTC.
    /// </summary>
    public static DateTime ParsePdfDate(this string pdfDate)
    {
        try
        {
            // Blank input and any parse failure both give DateTime.MinValue, so callers cannot
            // tell them apart.
            if (string.IsNullOrWhiteSpace(pdfDate))
            {
                return DateTime.MinValue;
            }

            if (pdfDate.StartsWith("D:"))
            {
                pdfDate = pdfDate[2..];
            }

            // Missing trailing fields default to January 1, midnight, so "D:2024" gives 2024-01-01
            // 00:00:00.
            var year = pdfDate.Length >= 4 ? int.Parse(pdfDate.Substring(0, 4)) : 1;
            // A field that is only partly present is ignored: "2024031" has 7 characters, so the
            // day still defaults to 1.
            var month = pdfDate.Length >= 6 ? int.Parse(pdfDate.Substring(4, 2)) : 1;
            var day = pdfDate.Length >= 8 ? int.Parse(pdfDate.Substring(6, 2)) : 1;
            var hour = pdfDate.Length >= 10 ? int.Parse(pdfDate.Substring(8, 2)) : 0;
            var minute = pdfDate.Length >= 12 ? int.Parse(pdfDate.Substring(10, 2)) : 0;
            var second = pdfDate.Length >= 14 ? int.Parse(pdfDate.Substring(12, 2)) : 0;

            // Out-of-range fields such as month 13 make the constructor throw, and the catch turns
            // that into MinValue.
            return new DateTime(year, month, day, hour, minute, second, DateTimeKind.Utc);
        }
        catch
        {
            return DateTime.MinValue;
        }
    }
}
