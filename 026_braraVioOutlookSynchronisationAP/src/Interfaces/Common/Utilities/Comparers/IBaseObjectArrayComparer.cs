/*
 * Equality comparer that carries a string-keyed Arguments dictionary; because T is contravariant,
 * a comparer for a base type also serves derived types.
 */
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Common.Utilities.Comparers
{
    public interface IBaseObjectArrayComparer<in T> : IEqualityComparer<T>
    {
        Dictionary<string, object> Arguments { get; set; }
    }
}
