using System.Text.RegularExpressions;

namespace braraVio.Common.Extensions
{
    /// <summary>
    /// Pattern matching on texts, as the SQL export engine (003) compares SQL type names.
    /// </summary>
    public static class StringExtensions
    {
        /// <summary>
        /// Whether the whole text matches the regular expression, e.g. "nvarchar(50)".Like(@"nvarchar\(([0-9]*)\)").
        /// </summary>
        public static bool Like(this string text, string pattern, RegexOptions options = RegexOptions.None)
            => Regex.IsMatch(text, "^(?:" + pattern + ")$", options);
    }
}
