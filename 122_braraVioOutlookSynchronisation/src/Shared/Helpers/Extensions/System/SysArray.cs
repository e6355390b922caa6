using braraVio.Outlook.Synchronisation.Shared.Enums.BraraVio;
using System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.Outlook.Synchronisation.Shared.Helpers.Extensions.System
{
    /// <summary>
    /// Static class for array-based extensions. 
    /// </summary>
    public static class SysArray
    {
        /// <summary>
        /// Excludes entries from an string-based array, based on dimension and value.
        /// </summary>
        /// <param name="array"></param>
        /// <param name="target"></param>
        /// <param name="column"></param>
        /// <param name="dimension"></param>
        /// <returns></returns>
        public static string[,] Exclude(this string[,] array, object target, int column = 0, int dimension = 0)
        {
            // Rows are counted along the given dimension, yet rows are indexed as the first index,
            // so only dimension 0 matches the loop.
            var length = array.GetLength(dimension);
            var entries = new List<string[]>();

            for (var i = 0; i < length; i++)
            {
                // Equals compares by value for strings, so every row whose cell in that column
                // equals target is dropped, not only the first.
                if (Equals(array[i, column], target)) continue;

                var columns = array.GetLength(1);
                var rows = new string[columns];
                for (var j = 0; j < columns; j++)
                {
                    rows[j] = array[i, j];
                }

                entries.Add(rows);
            }

            var newLength = entries.Count;

            // If every row matches, the result has zero rows but keeps the column count.
            var tmpArray = new string[newLength, array.GetLength(1)];
            for (var ctr = 0; ctr < newLength; ctr++)
            {
                for (var ctc = 0; ctc < array.GetLength(1); ctc++)
                {
                    tmpArray[ctr, ctc] = entries[ctr][ctc];
                }
            }

            return tmpArray;
        }

        /// <summary>
        /// Finds a value in an object-based array, based on dimension and value.
        /// </summary>
        /// <param name="array"></param>
        /// <param name="target"></param>
        /// <param name="column"></param>
        /// <param name="dimension"></param>
        /// <returns></returns>
        public static int Find(this object[,] array, object target, int column = 0, int dimension = 0)
        {
            var length = array.GetLength(dimension);
            for (var i = 0; i < length; i++)
            {
                if (Equals(array[i, column], target))
                {
                    return i;
                }
            }

            // -1 means no row matched; callers test for this value.
            return -1;
        }

        /// <summary>
        /// Checks for a given value in an object-based array, based on dimension and value.
        /// </summary>
        /// <param name="array"></param>
        /// <param name="target"></param>
        /// <param name="dimension"></param>
        /// <param name="column"></param>
        /// <returns></returns>
        public static bool Contains(this object[,] array, object target, int dimension = 0, int column = 0)
        {
            var length = array.GetLength(dimension);
            for (var i = 0; i < length; i++)
            {
                if (Equals(array[i, column], target))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Checks if objects are available in an array.
        /// </summary>
        /// <param name="array"></param>
        /// <returns></returns>
        public static bool Any(this object[,] array)
        {
            if (array == null) return false;

            foreach (var item in array)
                if (item != null) return true;

            return false;
        }

        /// <summary>
        /// Calculates columns that correspond with an enumeration value.
        /// </summary>
        /// <param name="fieldMappings"></param>
        /// <param name="constName"></param>
        /// <returns></returns>
        public static int[] CountByField(this string[,] fieldMappings, string constName)
        {
            var ctr = 0;
            var slices = new List<int>();
            for (var i = 0; i < fieldMappings.GetLength(0); i++)
            {
                // Column 1 holds the name compared against.
                if (!Equals(fieldMappings[i, 1], constName)) continue;

                slices.Add(i);
                ctr++;
            }

            // The last element is the count of matches, not a row index. Example: matches at rows
            // 2 and 5 give [2, 5, 2].
            slices.Add(ctr);
            return slices.ToArray();
        }

        /// <summary>
        /// Gets the repective outlook fields and their corresponding properties from an enumeration value.
        /// </summary>
        /// <param name="fieldMappings"></param>
        /// <param name="exOlFields"></param>
        /// <returns></returns>
        public static object[,] GetExOlValues(this string[,] fieldMappings, params string[] exOlFields)
        {
            var exChoices = exOlFields.Length;
            // One row per requested field: row index, field name and the parsed type from column
            // 4.
            var exOlValues = new object[exChoices, 3];

            for (var i = 0; i < exChoices; i++)
            {
                var exOlField = exOlFields[i];
                var index = fieldMappings.Find(exOlField);
                // Fields not found leave their row all null, so the result keeps the same order
                // and length as the input.
                if (index == -1) continue;

                exOlValues[i, 0] = index;
                exOlValues[i, 1] = exOlField;

                // A non-numeric type cell leaves the third cell null.
                if (int.TryParse(fieldMappings[index, 4], out var exOlFieldType))
                    exOlValues[i, 2] = exOlFieldType;
            }

            return exOlValues;
        }

        public static int[] GetSlice(this string[,] fieldMappings, QueryType? queryTypeEx)
        {
            var slice = Array.Empty<int>();
            if (queryTypeEx.HasValue)
            {
                // Hole die Zählung der gesamten Stufen, die aufeinander aufbauen.
                var counts = fieldMappings.CountByField((queryTypeEx.Value).GetName());

                // Lasse den letzten Eintrag persistieren, dieser enthält die Zählung der gesamten Werte in einem Bereich.
                slice = counts.Skip(0).Take(counts.Length - 1).ToArray();
            }

            return slice;
        }

        /// <summary>
        /// Compares the values of two array objects against each other. Through iteration it compares each field of an array with
        /// the values from the other.
        /// </summary>
        /// <param name="olItem"></param>
        /// <param name="record"></param>
        /// <param name="isIgnoreTime"></param>
        /// <returns></returns>
        public static bool Equals(this object[] olItem, object[] record, bool isIgnoreTime)
        {
            // The last four positions of olItem are never compared. record must be at least as
            // long as olItem minus four, or indexing throws.
            const int excludedFields = 4;

            if (olItem == null || record == null) throw new ArgumentNullException(nameof(olItem), $"Ein oder beide Arrays sind null: {nameof(olItem)}, {nameof(record)}");

            for (var i = 0; i < olItem.Length - excludedFields; i++)
            {
                var itemA = olItem[i];
                var itemB = record[i];

                if (itemA is DateTime dateA && itemB is DateTime dateB)
                {
                    // Two placeholder dates count as equal; one placeholder against a real date is
                    // still compared.
                    if (SysDateTime.CheckIfDefault(dateA) && SysDateTime.CheckIfDefault(dateB)) continue;
                    switch (isIgnoreTime)
                    {
                        case true when dateA.Date != dateB.Date:
                        case false when dateA != dateB:
                            return false;
                    }
                }
                else
                {
                    // Null and empty string are treated as the same missing value on both sides.
                    if (((itemB == null) || Equals(itemB, string.Empty)) &&
                        ((itemA == null) || Equals(itemA, string.Empty))) continue;

                    if (!Equals(itemA, itemB)) return false;
                }
            }

            return true;
        }
    }
}
