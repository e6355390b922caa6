using System.Collections.Generic;
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers;

namespace braraVio.Outlook.Synchronisation.Common.Utilities.Comparers;

/// <summary>
///     Base implementation of a comparer for comparing arrays of objects.
/// </summary>
public class BaseObjectArrayComparer : IBaseObjectArrayComparer<object[]>
{
    /// <summary>
    /// Only the subclasses use these extra settings. The base comparison ignores them.
    /// </summary>
    public Dictionary<string, object> Arguments { get; set; }

    /// <summary>
    ///     Determines whether two object arrays are equal.
    /// </summary>
    /// <param name="x">The first object array to compare.</param>
    /// <param name="y">The second object array to compare.</param>
    /// <returns><c>true</c> if the object arrays are equal; otherwise, <c>false</c>.</returns>
    public virtual bool Equals(object[] x, object[] y)
    {
        // Two references to the same array, or two nulls, are equal.
        if (x == y) return true;
        if (x == null || y == null) return false;
        if (x.Length != y.Length) return false;

        // Compares element by element using object.Equals, so boxed values compare by value.
        for (var i = 0; i < x.Length; i++)
            if (!Equals(x[i], y[i]))
                return false;

        return true;
    }

    /// <summary>
    ///     Calculates the hash code for an object array.
    /// </summary>
    /// <param name="obj">The object array for which to calculate the hash code.</param>
    /// <returns>The hash code for the object array.</returns>
    public virtual int GetHashCode(object[] obj)
    {
        // The standard 17/23 combination depends on element order. Equal arrays give equal hashes,
        // and null elements count as 0.
        var hash = 17;
        foreach (var i in obj) hash = hash * 23 + (i != null ? i.GetHashCode() : 0);
        return hash;
    }

    /// <summary>
    ///     Determines whether an object is null or an empty equivalent.
    /// </summary>
    /// <param name="obj">The object to check.</param>
    /// <returns><c>true</c> if the object is null or an empty equivalent; otherwise, <c>false</c>.</returns>
    protected bool IsNullOrEmptyEquivalent(object obj)
    {
        // Null and "" count as the same empty value, so the subclasses treat them as a match.
        return obj == null || Equals(obj, string.Empty);
    }
}
