/*
 * Turns an int into an enum value, or into a given default.
 */
using System;

namespace braraVio.Tools.Pdf.Shared.Extensions
{
    public static class Enums
    {
        /// <summary>
        /// Only named values pass IsDefined, so an unnamed combination of flags returns
        /// defaultValue.
        /// </summary>
        public static TEnum GetEnum<TEnum>(this int value, TEnum defaultValue) where TEnum : struct, Enum
        => Enum.IsDefined(typeof(TEnum), value) 
            ? (TEnum)(object)value 
            : defaultValue;
    }
}
