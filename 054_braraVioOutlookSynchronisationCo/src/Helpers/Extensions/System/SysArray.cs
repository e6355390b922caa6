using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using braraVio.Outlook.Synchronisation.API.Enums.BraraVio;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System;

/// <summary>
///     Extension methods for arrays including: <br />
///     <see cref="Exclude(string[,],object,int,int)" /><br />
///     <see cref="Find(object[,],object,int,int)" />
/// </summary>
public static class SysArray
{
    /// <summary>
    ///     Excludes elements from a two-dimensional array based on a target value.
    /// </summary>
    /// <param name="array">The array to modify.</param>
    /// <param name="target">The target value to exclude.</param>
    /// <param name="column">The column index to search for the target value (default: 0).</param>
    /// <param name="dimension">The dimension to search within the array (default: 0).</param>
    /// <returns>The modified array with excluded elements.</returns>
    public static string[,] Exclude(this string[,] array, object target, int column = 0, int dimension = 0)
    {
        // Rows are counted along the given dimension, but the column and the row copy always use
        // dimension 1 as the row width.
        var lenght = array.GetLength(dimension);

        var listArray = new List<string[]>();

        for (var i = 0; i < lenght; i++)
            if (!Equals(array[i, column], target))
            {
                var lenghtRow = array.GetLength(1);
                var objar = new string[lenghtRow];

                for (var j = 0; j < lenghtRow; j++) objar[j] = array[i, j];
                listArray.Add(objar);
            }

        var listLenght = listArray.Count;
        // If every row is removed, the result is a 0 by width array, not null.
        var newArray = new string[listLenght, array.GetLength(1)];

        for (var i = 0; i < listLenght; i++)
            for (var j = 0; j < array.GetLength(1); j++)
                newArray[i, j] = listArray[i][j];

        return newArray;
    }

    /// <summary>
    ///     Finds the index of the first occurrence of a target value in a two-dimensional array.
    /// </summary>
    /// <param name="array">The array to search.</param>
    /// <param name="target">The target value to find.</param>
    /// <param name="column">The column index to search for the target value (default: 0).</param>
    /// <param name="dimension">The dimension to search within the array (default: 0).</param>
    /// <returns>The index of the first occurrence of the target value in the array, or -1 if not found.</returns>
    public static int Find(this object[,] array, object target, int column = 0, int dimension = 0)
    {
        var rows = array.GetLength(dimension);
        for (var i = 0; i < rows; i++)
            if (Equals(array[i, column], target))
                return i;

        return -1;
    }

    /// <summary>
    /// Finds the indices of duplicate values in a two-dimensional array.
    /// </summary>
    /// <param name="array">The array to search.</param>
    /// <param name="target">The target value to find.</param>
    /// <param name="column">The column index to search for the target value (default: 0).</param>
    /// <param name="dimension">The dimension to search within the array (default: 0).</param>
    /// <returns>A list of tuples containing the indices and whether the value is a search query.</returns>
    public static List<(int Indices, bool IsSearch)> FindDuplicateIndices(this object[,] array, object target,
        int column = 0, int dimension = 0)
    {
        var indices = new List<(int Indices,bool IsSearch)>();

        var rows = array.GetLength(dimension);

        for (var i = 0; i < rows; i++)
            if (Equals(array[i, column], target))
            {
                var second = Equals(array[i, 1], QueryType.SEARCH.GetName());
                indices.Add((i,second));
            }

        // Fewer than two matches return an empty list, so one mapping alone is never reported as a
        // duplicate.
        return indices.Count <= 1 ? new List<(int Indices,bool IsSearch)>() : indices;
    }

    /// <summary>
    ///     Checks if a two-dimensional array contains a target value.
    /// </summary>
    /// <param name="array">The array to search.</param>
    /// <param name="target">The target value to find.</param>
    /// <param name="dimension">The dimension to search within the array (default: 0).</param>
    /// <param name="column">The column index to search for the target value (default: 0).</param>
    /// <returns>True if the target value is found in the array, false otherwise.</returns>
    public static bool Contains(this object[,] array, object target, int dimension = 0, int column = 0)
    {
        var rows = array.GetLength(dimension);
        for (var i = 0; i < rows; i++)
            if (Equals(array[i, column], target))
                return true;

        return false;
    }

    /// <summary>
    /// Checks if a two-dimensional array is not null and contains any elements.
    /// </summary>
    /// <param name="array">The array to check.</param>
    /// <returns>True if the array is not null and contains elements, false otherwise.</returns>
    public static bool Any(this object[,] array)
    {
        if (array == null)
            return false;

        // Walking the actual bounds also handles arrays whose indices do not start at zero.
        var rowsFirstIndex = array.GetUpperBound(0);
        var lenghtFirstRow = array.GetUpperBound(1);

        for (var i = array.GetLowerBound(0); i <= rowsFirstIndex; i++)
            for (var j = array.GetLowerBound(1); j <= lenghtFirstRow; j++)
                if (array[i, j] != null)
                    return true;

        return false;
    }

    /// <summary>
    ///     Counts the number of occurrences of a field in a two-dimensional array and retrieves the indices of those
    ///     occurrences.
    /// </summary>
    /// <param name="fieldMappings">The array of field mappings.</param>
    /// <param name="constName">The constant name of the field.</param>
    /// <returns>
    ///     An array containing the indices of the occurrences of the field and the total count of occurrences. The last
    ///     element of the array is the total count of occurrences.
    /// </returns>
    public static int[] CountByField(this string[,] fieldMappings, string constName)
    {
        var count = 0;
        var indexes = new List<int>();

        for (var i = 0; i < fieldMappings.GetLength(0); i++)
            if (Equals(fieldMappings[i, 1], constName))
            {
                indexes.Add(i);
                count++;
            }

        // The count is appended as the last element: matches at rows 2 and 5 give [2, 5, 2].
        indexes.Add(count);

        return indexes.ToArray();
    }

    /// <summary>
    ///     Retrieves the values of specific Outlook fields (external to Outlook) from a two-dimensional array.
    /// </summary>
    /// <param name="fieldMappings">The array of field mappings.</param>
    /// <param name="exOlFields">The array of Outlook fields to retrieve.</param>
    /// <returns>An array containing the values of the specified Outlook fields.</returns>
    public static object[,] GetExOlValues(this string[,] fieldMappings, params string[] exOlFields)
    {
        var len = exOlFields.Length;
        var list = new List<object[]>();

        for (var i = 0; i < len; i++)
        {
            var name = exOlFields[i];

            // Names are looked up in column 0. Names that are not found are skipped, so the result
            // may have fewer rows than inputs.
            var index = fieldMappings.Find(name);
            if (index != -1)
            {
                var objRow = new object[3];
                objRow[0] = index;
                objRow[1] = name;
                // Column 4 holds the number. If it does not parse, the third cell stays null.
                if (int.TryParse(fieldMappings[index, 4], out var result)) objRow[2] = result;

                list.Add(objRow);
            }
        }

        var listLength = list.Count;
        var resultArray = new object[listLength, 3];

        for (var i = 0; i < listLength; i++)
            for (var j = 0; j < 3; j++)
                resultArray[i, j] = list[i][j];

        return resultArray;
    }

    /// <summary>
    ///     Retrieves the indices of the fields in a two-dimensional array based on the query type.
    /// </summary>
    /// <param name="fieldMappings">The array of field mappings.</param>
    /// <param name="queryTypeEx">The query type.</param>
    /// <returns>An array containing the indices of the fields based on the query type.</returns>
    public static int[] GetSlice(this string[,] fieldMappings, QueryType? queryTypeEx)
    {
        var indexes = Array.Empty<int>();
        // A null query type gives an empty array.
        if (queryTypeEx.HasValue)
        {
            var countedByQueryTypeEx = fieldMappings.CountByField(queryTypeEx.Value.GetName());

            indexes = countedByQueryTypeEx
                .Skip(0)
                .Take(countedByQueryTypeEx.Length - 1) //last element is a sum of a count
                .ToArray();
        }

        return indexes;
    }

    /// <summary>
    /// Appends the values of a two-dimensional array to a StringBuilder.
    /// </summary>
    /// <param name="array">The two-dimensional array.</param>
    /// <param name="sb">The StringBuilder to append the values to.</param>
    /// <param name="column">The column index to use for retrieving the values from the array (default is 0).</param>
    /// <param name="dimension">The dimension index to use for retrieving the values from the array (default is 0).</param>
    public static void AppendValues(this object[,] array, StringBuilder sb, int column = 0, int dimension = 0)
    {
        var rows = array.GetLength(dimension);
        for (var i = 0; i < rows; i++)
        {
            sb.Append(array[i, column]);
            sb.Append("; ");
        }

        // Only the trailing space is removed, so the text ends with ";". Any text already in sb is
        // kept.
        if (sb.Length > 0)
            sb.Length -= 1;
    }
}
