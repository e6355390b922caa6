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

        /// <summary>
        /// Returns the Guid in its "B" form (hyphens, in braces), the form of the OrgDb record oids.
        /// </summary>
        public static string ToStringWithBraces(this Guid value) => value.ToString("B");
    }
}

namespace braraVio.Common.Extensions.Data
{
    using TB.ComponentModel;

    /// <summary>
    /// Value conversions of the data parts, handed on to UniversalTypeConverter.
    /// </summary>
    public static class DataConversionExtensions
    {
        public static bool IsConvertibleTo<T>(this object value) => value.CanConvertTo<T>();

        public static bool IsConvertibleTo(this object value, Type destinationType) =>
            UniversalTypeConverter.CanConvert(value, destinationType);

        public static T To<T>(this object value) => value.ConvertTo<T>();

        public static T To<T>(this object value, System.Globalization.CultureInfo culture) => value.ConvertTo<T>(culture);

        public static object To(this object value, Type destinationType) =>
            UniversalTypeConverter.Convert(value, destinationType);
    }
}
