using System.Collections.Generic;

using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Common.ComponentModel
{
  /// <summary>
  /// Compares entities of one type by their ObjectId, as <see cref="ObjectIdEqualityComparer"/> does.
  /// </summary>
  public class ObjectIdEqualityComparer<T> : IEqualityComparer<T> where T : IDataEntityBase
  {
    private static readonly ObjectIdEqualityComparer Comparer = new ObjectIdEqualityComparer();

    public bool Equals(T x, T y) => Comparer.Equals(x, y);

    public int GetHashCode(T obj) => Comparer.GetHashCode(obj);
  }
}
