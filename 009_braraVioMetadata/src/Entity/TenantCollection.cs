/*
 * Tracks the tenants linked to one owner entity as a lazily loaded collection of TenantReference
 * rows that records changes in memory. Lookups first search the in-memory CurrentElements list. On
 * a miss they query the data context for the owner's reference and pull the found row into
 * CurrentElements, unless it was marked deleted. Add and Remove only move references between
 * CurrentElements and DeletedElements, and Count and enumeration merge stored rows with unstored
 * additions and subtract deletions. Remove and Refresh flag the collection read-only while they
 * run and clear the flag in a finally block.
 */
#pragma warning disable CS1591 // Missing XML comments
namespace braraVio.Metadata.Entity
{
    using Autofac;
    using braraVio.Common.ComponentModel;
    using braraVio.Common.Diagnostics;
    using braraVio.Data.Common.Collections;
    using braraVio.Data.Contracts.Diagnostics;
    using braraVio.Data.Contracts.Entity;
    using braraVio.Metadata.Contracts;
    using braraVio.Metadata.Public.Model;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Entity;
    using System.Linq;
    using Resources = braraVio.Data.Messages.Resources;

    /// <summary>
    /// TOwner only types the constructor argument; Owner is exposed as IDataEntityBase, and its
    /// ObjectId is the ReferenceObjectId that every store query here filters on.
    /// </summary>
    public class TenantCollection<TOwner> : EntityCollectionBase<TenantReference, DataContext>, ITenantCollection<TOwner>
        where TOwner : IDataEntityBase
    {
        /// <summary>
        /// Compares references by the pair of owner id and tenant id, ignoring ObjectId and
        /// UniqueId. A stored row and a new in-memory reference to the same tenant therefore count
        /// as one in the set operations of GetEnumerator.
        /// </summary>
        private class ReferenceEqualityConparer : IEqualityComparer<TenantReference>
        {
            public bool Equals(TenantReference x, TenantReference y)
            {
                // Both sides must be non-null, so two nulls are not equal under this comparer.
                return x != null && y != null && x.ReferenceObjectId == y.ReferenceObjectId && x.TenantObjectId == y.TenantObjectId;
            }

            public int GetHashCode(TenantReference obj)
            {
                // Hashes the joined text of both ids, so pairs that are equal under Equals give
                // equal hashes.
                return string.Format("{0}{1}", obj.ReferenceObjectId, obj.TenantObjectId).GetHashCode();
            }
        }

        private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(TenantCollection<TOwner>));

        public TenantCollection(TOwner owner)
        {
            Owner = owner;
        }
        /// <inheritdoc cref="ITenants.this[Guid]" />
        public ITenant this[Guid objectId]
        {
            get
            {
                // On a cache miss Contains loads the reference into CurrentElements, which is what
                // lets First below find it; a missing or deleted tenant raises
                // EntityNotFoundException instead.
                if (!this.Contains(objectId))
                {
                    throw new EntityNotFoundException(objectId);
                }

                return CurrentElements.First(p => p.TenantObjectId == objectId).Tenant;
            }
        }
        /// <inheritdoc cref="ITenants.this[string]" />
        public ITenant this[string name]
        {
            get
            {
                if (!this.Contains(name))
                {
                    throw new EntityNotFoundException(name);
                }

                // The name match uses string ==, so it is an exact, case-sensitive comparison.
                return CurrentElements.First(p => p.Tenant.Name == name).Tenant;
            }
        }
        /// <inheritdoc cref="ITenants.this[ITenant]" />
        public ITenant this[ITenant tenant]
        {
            get
            {
                // Guard hands back the checked argument, so the reassignment keeps the same
                // tenant.
                tenant = Guard.ArgumentNotNull(tenant, nameof(tenant));

                if (!this.Contains(tenant.ObjectId))
                {
                    throw new EntityNotFoundException(tenant);
                }

                return CurrentElements.First(p => p.TenantObjectId == tenant.ObjectId).Tenant;
            }
        }
        public override int Count
        {
            get
            {
                using (var context = CreateSafeDataContext<DataContext>())
                {
                    // References with UniqueId zero are counted as not yet in the store. Example:
                    // 5 stored rows for the owner, 2 new references with UniqueId zero and 1
                    // deleted element give 5 + 2 - 1 = 6.
                    return (context.TenantReferences.Count(p => p.ReferenceObjectId == Owner.ObjectId) + CurrentElements.Count(p => p.UniqueId == 0)) - DeletedElements.Count;
                }
            }
        }
        protected override log4net.ILog Logger => _logger;

        public IDataEntityBase Owner { get; }
        protected override Autofac.ILifetimeScope Scope => MetadataInstance.Scope;
        /// <inheritdoc cref="ITenants.Add(ITenant)" />
        public void Add(ITenant item)
        {
            item = Guard.ArgumentNotNull(item, nameof(item));

            // Contains also queries the store, so a tenant already linked in the database but not
            // yet loaded is rejected as a duplicate too.
            if (Contains(item))
            {
                throw new DuplicateEntryException(item.ObjectId);
            }

            // Re-adding a tenant removed earlier revives the existing reference instead of
            // creating a second one for the same pair.
            var found = DeletedElements.FirstOrDefault(p => p.TenantObjectId == item.ObjectId);
            if (found != null)
            {
                DeletedElements.Remove(found);

                CurrentElements.Add(found);

                return;
            }

            // The cast requires the concrete Tenant type; any other ITenant implementation throws
            // InvalidCastException.
            found = new TenantReference(item.ObjectId, Owner.ObjectId, MetadataInstance) { TenantEntity = (Tenant)item };

            CurrentElements.Add(found);
        }
        /// <inheritdoc cref="ITenants.Contains(Guid)" />
        public override bool Contains(Guid objectId)
        {
            if (CurrentElements.Any(p => p.TenantObjectId == objectId))
            {
                return true;
            }

            using (var context = CreateDataContext<DataContext>())
            {
                var found = context.TenantReferences.Where(p => p.ReferenceObjectId == Owner.ObjectId && p.TenantObjectId == objectId)
                                                    .Include(i => i.TenantEntity)
                                                    .FirstOrDefault();
                
                
                // A stored row removed in this session is reported absent and not reloaded, so
                // deletions survive later lookups.
                if(found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                {
                    return false;
                }

                // Caching the row here means later calls and the indexers find it without another
                // query.
                CurrentElements.Add(found);

                return true;
            }
        }
        /// <inheritdoc cref="ITenants.Contains(string)" />
        public override bool Contains(string name)
        {
            if (CurrentElements.Any(p => p.TenantEntity.Name == name))
            {
                return true;
            }

            using (var context = CreateDataContext<DataContext>())
            {
                var found = context.TenantReferences.Where(p => p.ReferenceObjectId == Owner.ObjectId && p.TenantEntity.Name == name)
                                                    .Include(i => i.TenantEntity)
                                                    .FirstOrDefault();
                
                
                if(found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                {
                    return false;
                }

                CurrentElements.Add(found);

                return true;
            }
        }
        public override bool Contains(TenantReference item)
        {
            item = Guard.ArgumentNotNull(item, nameof(item));

            // A reference belonging to another owner is rejected with InvalidReferenceException
            // rather than reported as absent.
            if (item.ReferenceObjectId != Owner.ObjectId)
            {
                throw new InvalidReferenceException(string.Format(Resources.Error_InvalidReferenceToExpected, item.ReferenceObjectId, Owner.GetType().Name));
            }
            // In memory the match is on the reference's own ObjectId; the store query below
            // matches on the tenant id instead.
            if(CurrentElements.Any(p => p.ObjectId == item.ObjectId))
            {
                return true;
            }

            using (var context = CreateDataContext<DataContext>())
            {
                var found = context.TenantReferences.Where(p => p.ReferenceObjectId == Owner.ObjectId && p.TenantObjectId == item.TenantObjectId)
                                                    .Include(i => i.TenantEntity)
                                                    .FirstOrDefault();
                
                
                if(found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                {
                    return false;
                }

                CurrentElements.Add(found);

                return true;
            }
        }
        public bool Contains(ITenant item)
        {
            return Contains(Guard.ArgumentNotNull(item, nameof(item)).ObjectId);
        }        /// <inheritdoc cref="ITenants.Create(string)" />
        public ITenant Create(string name)
        {
            // Always throws NotSupportedException; tenants are not created through this
            // collection.
            throw new NotSupportedException(string.Format(Resources.Error_CreationNotSupportedUseInstead, nameof(ITenants)));
        }
        protected override TContext CreateDataContext<TContext>()
        {
            // Resolves the context from the scope of the IMetadataContext service rather than from
            // this collection's Scope property.
            return ComponentFactory.GetService<IMetadataContext>().Scope.Resolve<TContext>();
        }
        /// <inheritdoc cref="ICollection{T}.CopyTo(T[], int)" />
        public void CopyTo(ITenant[] array, int arrayIndex)
        {
            Guard.ArgumentNotNull(array, nameof(array));
            // Writes one tenant per enumerated item starting at arrayIndex; an array too short for
            // all items throws IndexOutOfRangeException partway through.
            using (var items = GetEnumerator())
                while (items.MoveNext())
                    array[arrayIndex++] = items.Current;
        }

        /// <inheritdoc cref="braraVio.Data.Contracts.Collections.IDataCollection{T}.Find(Guid)" />
        ITenant braraVio.Data.Contracts.Collections.IDataCollection<ITenant>.Find(Guid objectId) => Contains(objectId) ? this[objectId] : null;

        /// <inheritdoc cref="IEnumerable{T}.GetEnumerator()" />
        public System.Collections.Generic.IEnumerator<ITenant> GetEnumerator()
        {
            using (var context = CreateSafeDataContext<DataContext>())
            {
                // ToList materializes the stored rows before the context is disposed. Union and
                // Except are deferred, so CurrentElements and DeletedElements are read only when
                // the caller moves through the enumerator.
                return context.TenantReferences.Where(p => p.ReferenceObjectId == Owner.ObjectId)
                                               .Include(i => i.TenantEntity)
                                               .ToList()
                                               .Union(CurrentElements.Where(p => p.UniqueId == 0), new ReferenceEqualityConparer())
                                               .Except(DeletedElements, new ReferenceEqualityConparer())
                                               .Select(s => s.TenantEntity)
                                               .GetEnumerator();
            }
        }
        internal TenantReference GetReferenceObject(ITenant tenant)
        {
            Guard.ArgumentNotNull(tenant, nameof(tenant));

            return GetReferenceObject(tenant.ObjectId);
        }
        internal TenantReference GetReferenceObject(Guid tenantObjectId)
        {
            if (!this.Contains(tenantObjectId))
            {
                throw new EntityNotFoundException(tenantObjectId);
            }

            // Contains has just ensured the reference sits in CurrentElements, so this returns the
            // loaded reference.
            return CurrentElements.FirstOrDefault(p => p.TenantObjectId == tenantObjectId);
        }
        /// <inheritdoc cref="ITenants.Remove(ITenant)" />
        public bool Remove(ITenant item)
        {
            return Remove(Guard.ArgumentNotNull(item, nameof(item)).ObjectId);
        }
        public override bool Remove(Guid tenantObjectId)
        {
            // Checked before the permission check, so a collection busy in another Remove or
            // Refresh reports read-only first.
            if (IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            if (!CanDelete)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);
            }

            try
            {
                // The flag blocks other changes while the lookup may query the store; the finally
                // block resets it even if Contains throws.
                SetReadOnly(true);

                if (!this.Contains(tenantObjectId))
                {
                    // A tenant not linked to the owner needs no removal, so the call reports true.
                    return true;
                }

                var found = CurrentElements.AsQueryable().FirstOrDefault(p => p.TenantObjectId == tenantObjectId);

                if (found == null)
                {
                    return true;
                }

                var removed = CurrentElements.Remove(found);

                // Only references with a nonzero UniqueId are remembered as deletions. Example:
                // Add then Remove of a brand-new tenant leaves both lists as they were before the
                // Add.
                if(removed && found.UniqueId != 0)
                {
                    DeletedElements.Add(found);
                }

                return removed;
            }
            finally
            {
                SetReadOnly(false);
            }
        }
        public override void Refresh(bool enforceRefresh = false)
        {
            if (!CanRead)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);
            }

            // Refresh discards both lists, so pending changes make it throw unless enforceRefresh
            // is true.
            if(!enforceRefresh && HasPendingChanges)
            {
                throw new PendingChangesException(GetType());
            }

            if(IsReadOnly)
            {
                throw new ReadOnlyException();
            }

            try
            {
                SetReadOnly(true);

                // Deletions and loaded rows are dropped together, so after the reload the
                // collection matches the store exactly.
                DeletedElements.Clear();
                CurrentElements.Clear();

                using (var context = CreateSafeDataContext<DataContext>())
                {
                    // Includes TenantEntity so the name lookups and indexers can read each
                    // tenant's data from the cached references.
                    CurrentElements.AddRange(context.TenantReferences.Where(p => p.ReferenceObjectId == Owner.ObjectId)
                                                                     .Include(i => i.TenantEntity));
                }
            }
            catch (Exception e)
            {
                // The failure is logged and rethrown unchanged, and the finally block still clears
                // the read-only flag.
                _logger.Error(e, Resources.Error_FailedRefreshing);

                throw;
            }
            finally
            {
                SetReadOnly(false);
            }
        }
        /// <summary>
        /// Follows the same steps as Remove(Guid), but locates the reference by the tenant's name.
        /// </summary>
        public override bool Remove(string name)
        {
            if (IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            if (!CanDelete)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);
            }

            try
            {
                SetReadOnly(true);

                if (!this.Contains(name))
                {
                    return true;
                }

                // Contains(name) has put any match into CurrentElements, so this exact name match
                // finds it there.
                var found = CurrentElements.AsQueryable().FirstOrDefault(p => p.TenantEntity.Name == name);

                if (found == null)
                {
                    return true;
                }

                var removed = CurrentElements.Remove(found);

                if(removed && found.UniqueId != 0)
                {
                    DeletedElements.Add(found);
                }

                return removed;
            }
            finally
            {
                SetReadOnly(false);
            }
        }
    }
}
#pragma warning restore CS1591
