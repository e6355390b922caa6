/*
 * Keeps the tenant links of one permission owner, stored as TenantPermission join rows but handed
 * out as ITenant. Two lists from the base class hold the in-memory state. CurrentElements caches
 * links loaded from the database or newly added, and DeletedElements holds persisted links waiting
 * to be removed. Lookups check the cache first, then query the owner's rows and cache any hit.
 * Count, CopyTo and enumeration merge the database rows with unsaved additions and subtract
 * pending deletions, so each call opens a data context.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Entity;
using System.Linq;
using System.Linq.Expressions;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Public.Model;
using Resources = braraVio.Data.Messages.Resources;

#endregion

namespace braraVio.Metadata.Entity
{
  public class PermissionTenants : EntityCollectionBase<TenantPermission, DataContext>, IPermissionTenants
  {
    #region Fields

    /// <summary>
    /// Shared by all instances and returned through the Logger override.
    /// </summary>
    private static readonly ILog _logger = typeof(PermissionTenants).Logger();

    #endregion

    #region Constructors

    /// <summary>
    /// The owner's ObjectId filters the database queries here and is stamped on links created by
    /// Add.
    /// </summary>
    public PermissionTenants(IPermission2 owner)
    {
      Owner = owner;
    }

    #endregion

    #region Instance Properties

    /// <summary>
    /// Dispatch order matters. A Guid is an id, a non-empty string is a name, an ITenant goes by
    /// its ObjectId and a TenantPermission goes by its tenant id. Null and the empty string match
    /// none of these and raise InvalidCastException.
    /// </summary>
    public ITenant this[object item] 
    {
      get
      { 
        if (item is Guid)
        {
          return this[(Guid)item];
        }
        var s = item as string;
        if (!String.IsNullOrEmpty(s))
        {
          return this[s];
        }
        var entity = item as ITenant;
        if (entity != null)
        {
          return this[entity.ObjectId];
        }
        var permission = item as TenantPermission;
        if (permission != null)
        {
          return this[permission];
        }
        throw new InvalidCastException();
      }
    }

    /// <summary>
    /// Contains loads a matching database row into CurrentElements, which is why the cache query
    /// below finds it. A link that is missing or pending deletion raises EntityNotFoundException.
    /// </summary>
    public ITenant this[Guid objectId] 
    {
      get
      {
        // check if the item is already contained in this collection
        if (!Contains(objectId))
        {
          throw new EntityNotFoundException(objectId);
        }
        return CurrentElements
          .Where(p => p.TenantObjectId == objectId)
          .Select(s => s.Tenant)
          .FirstOrDefault();
      }
    }
 
    /// <summary>
    /// Same flow as the id indexer, keyed on the tenant entity's Name.
    /// </summary>
    public ITenant this[string name] 
    {
      get
      {
        // check if the item is already contained in this collection
        if (!Contains(name))
        {
          throw new EntityNotFoundException(name);
        }
        return CurrentElements
          .Where(p => p.TenantEntity.Name == name)
          .Select(s => s.Tenant)
          .FirstOrDefault();
      }
    }

    public ITenant this[TenantPermission item]
    {
      get
      {
        Guard.ArgumentNotNull(item, "item");
        return this[item.TenantObjectId];
      }
    }

    public IPermission2 Owner { get; }

    #endregion

    #region IEntityCollectionBase implementation

    /// <summary>
    /// This scope resolves both new TenantPermission instances and the data contexts.
    /// </summary>
    protected override ILifetimeScope Scope => MetadataInstance.Scope;

    #endregion

    #region IDataCollection Members

    public void Add(ITenant item)
    {
      item = Guard.ArgumentNotNull(item, "item");
      // This check may query the database and cache the row it finds, so an already-persisted link
      // is also rejected as a duplicate.
      if (Contains(item))
      {
        throw new DuplicateEntryException(item.ObjectId);
      }
      var permission = Scope.Resolve<TenantPermission>();
      permission.PermissionObjectId = Owner.ObjectId;
      permission.Tenant = item;
      CurrentElements.Add(permission);
    }

    public override bool Contains(Guid objectId)
    {
      if (CurrentElements.Any(p => p.TenantObjectId == objectId))
      {
        return true;
      }
      // get the current state from the database
      using var context = CreateDataContext<DataContext>();
      var item = context.TenantPermissions.Where(p => p.PermissionObjectId == Owner.ObjectId && p.TenantObjectId == objectId).Include(i => i.TenantEntity).FirstOrDefault();
      // The deleted check runs after the query, so a persisted link queued for removal counts as
      // absent.
      if (item == null || DeletedElements.Any(p => p.TenantObjectId == objectId))
      {
        return false;
      }
      // Caching the row lets the indexers read it from CurrentElements right after this returns
      // true.
      CurrentElements.Add(item);
      return true;
    }

    public override bool Contains(string name)
    {
      if (CurrentElements.Any(p => p.TenantEntity.Name == name))
      {
        return true;
      }
      // get the current state from the database
      using var context = CreateDataContext<DataContext>();
      // Like the id overload, a link that is pending deletion is reported as absent even though the
      // database still holds it.
      var item = context.TenantPermissions.Where(p => p.PermissionObjectId == Owner.ObjectId && p.TenantEntity.Name == name).Include(i => i.TenantEntity).FirstOrDefault();
      if (item == null || DeletedElements.Any(p => p.TenantObjectId == item.TenantObjectId))
      {
        return false;
      }
      CurrentElements.Add(item);
      return true;
    }

    public override bool Contains(TenantPermission item)
    {
      item = Guard.ArgumentNotNull(item, "item");
      // Calls the base implementation directly, so the Contains(Guid) override above is not used
      // here.
      return base.Contains(item.TenantObjectId);
    }

    public bool Contains(ITenant item)
    {
      item = Guard.ArgumentNotNull(item, "item");
      return Contains(item.ObjectId);
    }

    public void CopyTo(ITenant[] array, Int32 arrayIndex)
    {
      Guard.ArgumentNotNull(array, "array");
      // Upper bound is array.Length - Count + persisted deletions. For example, a length of 10,
      // Count 4 and 1 persisted deletion allow arrayIndex from 0 to 7.
      Guard.ArgumentIsInRange(arrayIndex, 0, array.Length - Count + DeletedElements.Count(p => p.UniqueId != 0), null);

      using var context = CreateSafeDataContext<DataContext>();
      // The owner's database tenants are merged with tenants of unsaved links (UniqueId 0), then
      // tenants of pending deletions are removed. Union also drops duplicates.
      var items =
        context.TenantPermissions.Where(p => p.PermissionObjectId == Owner.ObjectId).Select(s => s.TenantEntity)
        .Union(CurrentElements.Where(p => p.UniqueId == 0).Select(s => s.TenantEntity))
        .Except(DeletedElements.Select(s => s.TenantEntity));
      foreach (var item in items)
      {
        array[arrayIndex++] = item;
      }
    }

    public override Int32 Count
    {
      get
      {
        using var context = CreateDataContext<DataContext>();
        // Database rows plus unsaved additions minus pending deletions. For example, 5 rows, 2 new
        // links and 1 deletion give 6.
        return
          context.TenantPermissions
            .Count(p => p.PermissionObjectId == Owner.ObjectId)
          +
          CurrentElements.Count(p => p.UniqueId == 0)
          -
          DeletedElements.Count;
      }
    }

    /// <summary>
    /// Supplies the connection string as the String constructor argument of the resolved context.
    /// </summary>
    protected override TContext CreateDataContext<TContext>()
    {
      return Scope.Resolve<TContext>(
        new TypedParameter(typeof(String), MetadataInstance.ConnectionString));
    }

    protected override ILog Logger => _logger;

    /// <summary>
    /// Tenants cannot be created through this collection; the message points callers to ITenants.
    /// </summary>
    public ITenant Create(String name)
    {
      throw new NotSupportedException(
        String.Format(
          Resources.Error_CreationNotSupportedUseInstead,
          typeof(ITenants).FullName));
    }

    /// <summary>
    /// Looks up by the link's own ObjectId, not the tenant id, and the database query is not
    /// limited to this owner.
    /// </summary>
    public override TenantPermission Find(Guid objectId)
    {
      // check if item is already in cache
      var sprocess = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
      if (sprocess != null)
      {
        return sprocess;
      }
      // get the current state from the database
      using var context = CreateSafeDataContext<DataContext>();
      sprocess = context.TenantPermissions.FirstOrDefault(p => p.ObjectId == objectId);
      if (sprocess != null)
      {
        CurrentElements.Add(sprocess);
      }
      return sprocess;
    }

    /// <summary>
    /// Explicit interface version keyed on the tenant id; returns null instead of throwing when
    /// absent.
    /// </summary>
    ITenant braraVio.Data.Contracts.Collections.IDataCollection<ITenant>.Find(Guid objectId) => Contains(objectId) ? this[objectId] : null;

    public IEnumerator<ITenant> GetEnumerator()
    {
      // get the latest data from the database
      using var context = CreateDataContext<DataContext>();
      // ToList materializes the rows before the context is disposed. Union and Except then run in
      // memory, comparing links with ObjectIdEqualityComparer.
      return
        context.TenantPermissions
          .Where(p => p.PermissionObjectId == Owner.ObjectId).Include(i => i.TenantEntity).ToList()
          .Union<TenantPermission>(CurrentElements.Where(p => p.UniqueId == 0), new ObjectIdEqualityComparer())
          .Except<TenantPermission>(DeletedElements, new ObjectIdEqualityComparer())
          .Select(s => s.TenantEntity).GetEnumerator();
    }

    /// <summary>
    /// Checks run in this order: read rights, then pending changes (skipped when enforceRefresh is
    /// true), then read-only. A collection that is already read-only cannot be refreshed.
    /// </summary>
    public override void Refresh(Boolean enforceRefresh = false)
    {
      if (!CanRead)
      {
        throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);
      }
      if (!enforceRefresh && HasPendingChanges)
      {
        throw new PendingChangesException(GetType());
      }
      if (IsReadOnly)
      {
        throw new ReadOnlyException();
      }
      try
      {
        // Marked read-only during the reload so Remove calls fail meanwhile. The finally block
        // clears the flag even if the query throws.
        SetReadOnly(this, true);
        CurrentElements.Clear();
        DeletedElements.Clear();

        using var context = CreateDataContext<DataContext>();
        CurrentElements.AddRange(context.TenantPermissions.Where(p => p.PermissionObjectId == Owner.ObjectId).Include(i => i.TenantEntity));
      }
      finally
      {
        SetReadOnly(this, false);
      }
    }

    public Boolean Remove(ITenant item)
    {
      item = Guard.ArgumentNotNull(item, "item");
      return Remove(item.ObjectId);
    }

    public override Boolean Remove(Guid objectId)
    {
      if (!CanDelete)
      {
        throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);
      }
      if (IsReadOnly)
      {
        throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
      }
      // A tenant that is not linked is treated as already removed and returns true.
      if (!Contains(objectId))
      {
        return true;
      }
      var obj = CurrentElements.FirstOrDefault(p => p.TenantObjectId == objectId);
      if (obj == null)
      {
        return true;
      }
      var result = CurrentElements.Remove(obj);
      // Only persisted links are queued for deletion; an unsaved addition is simply dropped from
      // the cache.
      if (result && obj.UniqueId != 0)
      {
        DeletedElements.Add(obj);
      }
      return result;
    }

    public override Boolean Remove(String name)
    {
      if (!CanDelete)
      {
        throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);
      }
      if (IsReadOnly)
      {
        throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
      }
      // Unlike the id overload, this does not call Contains. It searches the cache, then queries
      // the database directly.
      var item = CurrentElements.FirstOrDefault(p => p.TenantEntity.Name == name);
      if (item != null)
      {
        var result = CurrentElements.Remove(item);
        if (item.UniqueId == 0)
        {
          return result;
        }
        DeletedElements.Add(item);
        return result;
      }

      using var context = CreateDataContext<DataContext>();
      // A database hit is queued for deletion without being added to CurrentElements.
      item = context.TenantPermissions.FirstOrDefault(p => p.PermissionObjectId == Owner.ObjectId && p.TenantEntity.Name == name);
      if (item == null)
      {
        // Unlike the id overload, a name that matches nothing throws instead of returning true.
        throw new EntityNotFoundException(name);
      }
      DeletedElements.Add(item);
      return true;
    }
    #endregion
  }
}
