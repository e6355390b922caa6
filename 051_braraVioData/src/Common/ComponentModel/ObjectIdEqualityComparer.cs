/*
 * Compares data entities by ObjectId alone, so distinct instances with equal ids match; a null
 * entity or missing id matches only another null entity or missing id, never a present id.
 */
using System.Collections.Generic;

using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Common.ComponentModel
{
  // Implements IEqualityComparer
  public class ObjectIdEqualityComparer : IEqualityComparer<IDataEntityBase>
  {
    #region IEqualityComparer<IDataEntityBase> Members

    public bool Equals(IDataEntityBase x, IDataEntityBase y)
    {
      var xId = x?.ObjectId;
      var yId = y?.ObjectId;
      if ( xId.HasValue != yId.HasValue ) return false;

      if ( !xId.HasValue ) return true;

      return xId.GetValueOrDefault() == yId.GetValueOrDefault();
    }

    public int GetHashCode(IDataEntityBase obj) { return obj.ObjectId.GetHashCode(); }

    #endregion
  }
}
