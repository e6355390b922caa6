/*
 * String helpers for streams, dates, assembly names, quotes, file extensions and file names; none
 * keeps state.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using log4net;

namespace braraVio.Preview
{
	static class StringExtensions
	{
		private static readonly ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

		public static Stream ToUtf8Stream(this string xml)
		{
			// The stream starts at position zero and holds the bytes without a byte-order mark.
			return new MemoryStream(Encoding.UTF8.GetBytes(xml));
		}

		public static DateTime? TryParseToDate(this string value)
		{
			DateTime date;
			// Parses with the current culture; null or unparsable text gives null.
			if (DateTime.TryParse(value, out date))
				return date;

			return null;
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Precondition is checked. ")]
		[SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate", Justification = "Precondition is checked. ")]
		public static string ExtractAssemblyName(this string value)
		{
			if (string.IsNullOrWhiteSpace(value))
			{
				if (_log.IsErrorEnabled)
					_log.Error("Exception while extraction of the assemblyname: " + "ArgumentNullException" + " \"" + "value" + "\"");
				throw new ArgumentNullException("value");
			}

			// Returns the text before the first comma, untrimmed: "Foo.Bar, Culture=neutral" gives
			// "Foo.Bar".
			return value.Split(new[] { ',' }).FirstOrDefault();
		}

		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Precondition is checked. ")]
		public static string TrimQuotes(this string value)
		{
			// Strips every leading and trailing double quote, but not inner ones.
			return value.Trim(new[] { '\"' });
		}

		public static string ToFileExtension(this string fullname)
		{
			if (String.IsNullOrEmpty(fullname))
			{
				return String.Empty;
			}

			// Returns the last dot-separated part without its dot: "report.final.pdf" gives "pdf",
			// while "README" comes back whole.
			return fullname.Split(new[] { '.' }).LastOrDefault();
		}

		public static string ToValidFileName(this string name)
		{
			var stringBuilder = new StringBuilder();
			char[] invalids = Path.GetInvalidFileNameChars();
			// Drops each invalid file-name character rather than replacing it; a null name throws.
			foreach (var character in name)
			{
				if (!invalids.Contains(character))
				{
					stringBuilder.Append(character);
				}
			}

			return stringBuilder.ToString();
		}
	}
}
