using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace braraVio.Common.Extensions
{
    /// <summary>
    /// Releases COM objects that callers hold, and runs an action over each item of a sequence.
    /// </summary>
    public static class ComObjectExtensions
    {
        /// <summary>
        /// Releases the runtime callable wrapper when the object is a COM object; a managed object
        /// (such as the OrgDb stand-in's) is left alone.
        /// </summary>
        public static void ReleaseIfComObject(this object self)
        {
            if (self != null && Marshal.IsComObject(self))
                Marshal.ReleaseComObject(self);
        }

        public static void ForEach<T>(this IEnumerable<T> items, Action<T> action)
        {
            foreach (var item in items)
                action(item);
        }
    }
}
