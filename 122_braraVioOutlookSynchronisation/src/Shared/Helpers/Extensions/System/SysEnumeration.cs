using System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System
{
    /// <summary>
    /// Static class for enumeration based extensions.
    /// </summary>
    internal static class SysEnumeration
    {
        /// <summary>
        /// Similar to the foreach-function. Except this one working with 
        /// lambdas and delegates to execute actions onto the fly.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="collection"></param>
        /// <param name="action"></param>
        public static void ForEach<T>(this IEnumerable<T> collection, Action<T> action)
        {
            foreach (var item in collection)
            {
                action(item);
            }
        }

        /// <summary>
        /// Batches up the collection in a size corresponding to a given value.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="collection"></param>
        /// <param name="size"></param>
        /// <returns></returns>
        public static IEnumerable<IEnumerable<T>> GetBatches<T>(this IEnumerable<T> collection, int size)
        {
            // The whole source is enumerated once, up front, even if only the first batch is read.
            var list = collection.ToList();

            // A size of zero or less never advances i, so the loop does not end for a non-empty
            // list.
            for (var i = 0; i < list.Count; i += size)
            {
                // Every batch has size items except the last, which holds the rest. Example: 7
                // items with size 3 give 3, 3 and 1.
                yield return list.GetRange(i, Math.Min(size, list.Count - i));
            }
        }
    }
}
