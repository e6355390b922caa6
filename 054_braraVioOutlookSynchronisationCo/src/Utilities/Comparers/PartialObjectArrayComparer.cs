using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;

/// <summary>
///     Comparer for comparing partial object arrays.
/// </summary>
public class PartialObjectArrayComparer : IEqualityComparer<object[]>
{
    /// <summary>
    /// Both indices count back from the end of the array: an index of 1 means the last element.
    /// </summary>
    private readonly int _orgIdIndex;
    private readonly int _orgTableIndex;

    /// <summary>
    ///     Initializes an instance of the PartialObjectArrayComparer class.
    /// </summary>
    /// <param name="orgIdIndex">The index of the OrgId field.</param>
    /// <param name="orgTableIndex">The index of the OrgTable field.</param>
    public PartialObjectArrayComparer(int orgIdIndex, int orgTableIndex)
    {
        _orgIdIndex = orgIdIndex;
        _orgTableIndex = orgTableIndex;
    }

    /// <summary>
    ///     Determines whether two object arrays are equal.
    /// </summary>
    /// <param name="x">The first object array.</param>
    /// <param name="y">The second object array.</param>
    /// <returns>True if the object arrays are equal; otherwise, false.</returns>
    public bool Equals(object[] x, object[] y)
    {
        if (x == y)
            return true;
        if (x == null || y == null)
            return false;
        // Only the OrgId index is checked against the length. A larger OrgTable index would still
        // go out of range.
        if (x.Length < _orgIdIndex || y.Length < _orgIdIndex)
            return false;

        var xValueOrgId = x[x.Length - _orgIdIndex];
        var yValueOrgId = y[y.Length - _orgIdIndex];
        var xValueOrgTable = x[x.Length - _orgTableIndex];
        var yValueOrgTable = y[y.Length - _orgTableIndex];
        // Arrays count as equal when the OrgId and OrgTable values match, whatever the other
        // elements hold.
        return object.Equals(xValueOrgId, yValueOrgId) && object.Equals(xValueOrgTable, yValueOrgTable);
    }

    /// <summary>
    ///     Calculates the hash code for an object array.
    /// </summary>
    /// <param name="obj">The object array.</param>
    /// <returns>The hash code for the object array.</returns>
    public int GetHashCode(object[] obj)
    {
        // This uses the same two elements as Equals, so arrays that are equal also hash the same.
        if (obj == null || obj.Length < _orgIdIndex) return 0;
        var hash = 17;
        var orgIdValue = obj[obj.Length - _orgIdIndex];
        var orgTableValue = obj[obj.Length - _orgTableIndex];
        return (hash * 23 + (orgIdValue != null ? orgIdValue.GetHashCode() : 0)) * 23 +
               (orgTableValue != null ? orgTableValue.GetHashCode() : 0);
    }
}
