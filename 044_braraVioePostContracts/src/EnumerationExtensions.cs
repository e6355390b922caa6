/*
 * Adds LINQ-style helpers: run an action on each element, or split a collection into consecutive
 * chunks.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.ePost.Contracts
{
    internal static class EnumerationExtensions
    {
        /// <summary>
        /// Runs eagerly in enumeration order; an exception from the action stops the loop.
        /// </summary>
        public static void ForEach<T>(this IEnumerable<T> list, Action<T> action)
        {
            foreach (T item in list)
            {
                action(item);
            }
        }

        /// <summary>
        /// A count below 1 is treated as 1. Example: five items with count 2 give groups at
        /// index/count 0, 0, 1, 1, 2, that is [[a,b],[c,d],[e]]; an empty source gives an empty
        /// list.
        /// </summary>
        public static List<List<T>> Bundle<T>(this ICollection<T> source, int count)
        {
            if (count < 1)
            {
                count = 1;
            }
            var values = source.Select((x, i) => new { Index = i, Value = x });
            var groups = from v in values group v.Value by v.Index / count;
            return (from g in groups select g.ToList()).ToList();
        }
    }
}
