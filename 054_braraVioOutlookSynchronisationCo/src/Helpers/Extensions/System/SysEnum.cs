using System;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    public static class SysEnum
    {
        #region Methods

        public static string GetName<T>(this T value) where T : Enum
        {
            return Enum.GetName(typeof(T), value);
        }

        /// <summary>
        /// Goes through Int64 so flag values with the top bit set wrap to a negative int instead
        /// of overflowing.
        /// </summary>
        public static int ToIntBitwise<T>(this T value ) where T : Enum => 
            unchecked((int)Convert.ToInt64(value));

        #endregion
    }
}
