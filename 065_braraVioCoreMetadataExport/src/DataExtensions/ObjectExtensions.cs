using System;

namespace braraVio.Core.MetadataExport.DataExtensions
{
    public static class ObjectExtensions
    {
        /// <summary>
        /// Applies <paramref name="action"/> to the object and returns the object.
        /// </summary>
        public static T ApplyAndReturn<T>(this T self, Action<T> action)
        {
            action(self);
            return self;
        }
    }
}
