using System;
using System.Windows;
using System.Windows.Controls;

namespace braraVio.Preview
{
    internal static class StringExtensions
    {
        /// <summary>
        /// Extracts the extension from a filename
        /// </summary>
        /// <param name="filename">The filename you want to see the extension from</param>
        /// <returns>the filename extension</returns>
        public static string ExtractExtension(this string filename)
        {
            // Whitespace-only names also return empty.
            if (string.IsNullOrWhiteSpace(filename))
            {
                return string.Empty;
            }

            // With no dot the whole name comes back, so "README" yields "README"; "a.tar.gz"
            // yields "gz" and a trailing dot yields empty.
            var split = filename.Split('.');
            return split[split.Length - 1];
        }
    }
}
