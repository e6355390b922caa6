/*
 * Collection helpers for iteration, splitting a sequence into fixed-size chunks, finding rows of
 * one set with no counterpart in another, and writing record identifiers into log text.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;
using braraVio.Outlook.Synchronisation.Common.Wrappers.Localization;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    public static class SysEnumeration
    {
        #region Methods

        public static void ForEach(this IEnumerable collection, Action<object> action)
        {
            foreach (var item in collection)
            {
                action(item);
            }
        }

        public static void ForEach<T>(this IEnumerable<T> collection, Action<T> action)
        {
            foreach (var item in collection)
            {
                action(item);
            }
        }

        public static IEnumerable<IEnumerable<T>> GetBatches<T>(this IEnumerable<T> collection, int size)
        {
            // This is an iterator, so the source is copied into a list only when enumeration
            // starts. Slices come from that single copy; for example, 7 items with size 3 yield 3,
            // 3 and 1.
            var list = collection.ToList();
            var index = 0;
            while (index < list.Count)
            {
                yield return list.GetRange(index, Math.Min(size, list.Count - index));
                index += size;
            }
        }

        /// <summary>
        /// returns object array of primary whose items don't exist inside secondary
        /// </summary>
        public static IEnumerable<object[]> FindMissingElements(this IEnumerable<object[]> primary,
            IEnumerable<object[]> secondary, int indexId = 3, int indexTbl = 1)
        {
            var comparer = new PartialObjectArrayComparer(indexId, indexTbl);
            // Except also drops duplicates within primary. Equality depends only on the two
            // positions handed to the comparer.
            return primary.Except(secondary, comparer);
        }

        public static List<List<T>> Bundle<T>(this ICollection<T> source, int count)
        {
            // A count below 1 is raised to 1. Items are grouped by position divided by count: with
            // count 3, positions 0–2 form the first list, 3–5 the second and 6 the third.
            if (count < 1)
                count = 1;

            return source
                .Select((x, i) => new {Index = i, Value = x})
                .GroupBy(x => x.Index / count)
                .Select(x => x.Select(v => v.Value).ToList())
                .ToList();
        }

        public static void AddRange<T>(this ICollection<T> target, IEnumerable<T> source)
        {
            foreach (var item in source)
            {
                target.Add(item);
            }
        }

        public static void PrepareSaveOlItemsLog(this IEnumerable<object[]> olItems, StringBuilder sb)
        {
            sb.Append(" | Record IDs: ");
            olItems.AppendIds(sb, 3);
        }

        public static void PrepareSaveRecordsLog(this IEnumerable<object[]> records, StringBuilder sb)
        {
            sb.Append(" | Record OIDs: ");
            records.AppendIds(sb, 2);
        }

        private static void AppendIds(this IEnumerable<object[]> collection, StringBuilder sb, int index)
        {
            foreach (var record in collection)
            {
                if (record.Length < index) continue;

                // index counts from the end of each array: index 3 on a 5-element record reads
                // record[2]. Records shorter than index are skipped.
                sb.Append(record[record.Length - index]);
                sb.Append("; ");
            }

            if (sb.Length <= 0) return;

            // When at least one ID was written, this removes the space of the final "; ", leaving
            // a trailing ';'.
            sb.Length -= 1;
        }

        #endregion
    }
}
