using System;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System
{
    /// <summary>
    /// Static class for enumeration based extensions. 
    /// </summary>
    public static class SysEnum
    {
        /// <summary>
        /// Gets the name corespondent to the enumeration. 
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="value"></param>
        /// <returns></returns>
        public static string GetName<T>(this T value) where T : Enum
        {
            // Returns null when the value has no named member, for example a combined flags value.
            return Enum.GetName(typeof(T), value);
        }

        public static int ToIntBitwise<T>(this T value) where T : Enum
        {
            // Negative underlying values make Convert.ToUInt32 throw.
            return (int) Convert.ToUInt32(value);
        }
    }
}
