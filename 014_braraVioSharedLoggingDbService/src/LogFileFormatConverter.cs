/*
 * Maps LogFileFormat values to the strings kept in user properties and back; names match ignoring
 * case, and the combined format is also read as "text/xml".
 */
using System;
using braraVio.Shared.Logging.Model;

namespace braraVio.Shared.Logging.DbService
{
    public class LogFileFormatConverter
    {
        /// <summary>
        /// Never assigned in this class, so unrecognised strings give the enum's zero value.
        /// </summary>
        private static LogFileFormat _defaultLogFileFormat;

        public static LogFileFormat ConvertToLogFileFormat(string format)
        {
            switch (format.ToLower())
            {
                case "xml":
                    return LogFileFormat.XML;
                case "text":
                    return LogFileFormat.Text;
                case "xml/text":
                case "text/xml":
                    return LogFileFormat.XML_Text;
                default:
                    return _defaultLogFileFormat;
            }
        }

        public static string ConvertToString(LogFileFormat format)
        {
            switch (format)
            {
                case LogFileFormat.XML:
                    return "XML";
                case LogFileFormat.Text:
                    return "Text";
                case LogFileFormat.XML_Text:
                    return "XML/Text";
                default:
                    // Any value outside the three named members throws, so only these three can be
                    // saved.
                    throw new ArgumentOutOfRangeException("Format is not supported.");
            }
        }
    }
}
