namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    using global::System;
    using global::System.Runtime.InteropServices;

    public static class SysObject
    {
        /// <summary>
        /// Returns b when a is null, otherwise a.
        /// </summary>
        public static T Elvis<T>(this T a, T b) where T : class
        {
            var result = a;

            if (a == null)
            {
                result = b;
            }

            return result;
        }

        /// <summary>
        /// Picks b when a is true and c when false.
        /// </summary>
        public static T Elvis<T>(this bool a, T b, T c)
        {
            if (a == false)
            {
                return c;
            }

            return b;
        }

        public static T GetPropertyValue<T>(this object obj, string property)
        {
            // A null object or missing property gives null, which then fails to cast for a
            // non-nullable value type T.
            var value = obj?.GetType()?.GetProperty(property)?.GetValue(obj, null);
            return (T)value;
        }

        public static void Drain(this object obj)
        {
            // Non-COM objects and null are ignored.
            if (obj != null && Marshal.IsComObject(obj) == true)
            {
                Marshal.ReleaseComObject(obj);
            }
        }
    }
}
