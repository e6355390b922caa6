using System.Text.RegularExpressions;

namespace braraVio.Outlook.Synchronisation.Common.Utilities
{
    /// <summary>
    /// Provides helper methods for decoding escaped strings.
    /// </summary>
    public static class ResourceUtils
    {
        /// <summary>
        /// Null and empty input are returned unchanged, because Regex.Unescape would throw on null.
        /// A malformed escape still throws.
        /// </summary>
        public static string DecodeEscapes(string input)
        {
            return !string.IsNullOrEmpty(input) ? Regex.Unescape(input) : input;
        }
    }
}
