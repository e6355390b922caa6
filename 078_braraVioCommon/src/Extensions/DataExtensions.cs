using System;

namespace braraVio.Common.Extensions
{
    /// <summary>
    /// Extension methods that the data and metadata parts call on ids and values.
    /// </summary>
    public static class DataExtensions
    {
        /// <summary>
        /// Returns the Guid in its "D" form (hyphens, no braces).
        /// </summary>
        public static string ToStringWithoutBraces(this Guid value) => value.ToString("D");

        /// <summary>
        /// Returns the Guid in its "D" form, or null when there is none.
        /// </summary>
        public static string ToStringWithoutBraces(this Guid? value) => value?.ToString("D");
    }
}
