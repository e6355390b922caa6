using log4net;
using Autofac;
using System;
using System.Data;
using System.Data.Entity;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Messages;
using braraVio.Metadata.Public.Model;

namespace braraVio.Metadata.Entity
{
    using System.Collections.Generic;
    using System.Collections.Specialized;

    /// <summary>
    /// Represents a collection of datacontext data.
    /// </summary>
    public class Tenants : EntityCollectionBase<Tenant, DataContext>, ITenants, INotifyCollectionChanged
    {
        public const string DefaultTenantTag = "DefaultTenant";
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(Tenants));

        /// <summary>
        /// Gets the <see cref="ITenant"/> with the specified <paramref name="objectId"/>.
        /// </summary>
        /// <value>
        /// The <see cref="ITenant"/>.
        /// </value>
        /// <param name="objectId">The object id.</param>
        public ITenant this[Guid objectId]
        {
            get
            {
                // The cache is checked first, so a tenant already loaded is returned without a
                // database round trip and keeps any unsaved edits.
                var found = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
                if (found != null)
                    return found;
                // A miss goes to the database; a match is added to the cache so the next lookup by
                // id finds it locally.
                using (var ctx = CreateSafeDataContext<DataContext>())
                {
                    found = ctx.Tenants.FirstOrDefault(p => p.ObjectId == objectId);
                    // Unlike Find, a missing tenant throws rather than returning null, and tenants
                    // marked as deleted are not filtered out here.
                    if (found == null)
                        throw new EntityNotFoundException(objectId);
                    CurrentElements.Add(found);
                }
                return found;
            }
        }

        /// <summary>
        /// Gets the <see cref="ITenant"/> with the specified <paramref name="name"/>.
        /// </summary>
        /// <value>
        /// The <see cref="ITenant"/>.
        /// </value>
        /// <param name="name">The name.</param>
        public ITenant this[string name]
        {
            get
            {
                // Names are compared exactly, so a name differing only in case is a miss and falls
                // through to the database query.
                var found = CurrentElements.FirstOrDefault(p => p.Name == name);
                if (found != null)
                    return found;
                using (var ctx = CreateSafeDataContext<DataContext>())
                {
                    found = ctx.Tenants.FirstOrDefault(p => p.Name == name);
                    if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                        throw new EntityNotFoundException(name);
                    CurrentElements.Add(found);
                }
                return found;
            }
        }

        /// <summary>Gets the logger.</summary>
        /// <value>The logger.</value>
        protected override ILog Logger
        {
            get { return _logger; }
        }

        /// <summary>Gets the scope.</summary>
        /// <value>The scope.</value>
        protected override ILifetimeScope Scope
        {
            get { return MetadataInstance.Scope; }
        }

        /// <summary>
        /// Adds the specified item.
        /// </summary>
        /// <param name="item">The item.</param>
        public void Add(ITenant item)
        {
            // Re-adding a tenant that was removed in this session only cancels the removal; it is
            // not put back into the current elements a second time.
            var deleted = DeletedElements.FirstOrDefault(p => p.ObjectId == Guard.ArgumentNotNull(item, "item").ObjectId);
            if (deleted != null)
            {
                DeletedElements.Remove(deleted);
                return;
            }
            // A tenant of any other ITenant type becomes null after the cast, so only Tenant
            // instances are really stored.
            CurrentElements.Add(item as Tenant);
        }

        /// <summary>
        /// Determines whether [contains] [the specified <paramref name="name"/>].
        /// </summary>
        /// <param name="name"></param>
        /// <returns>
        /// 	<c>true</c> if [contains] [the specified <paramref name="name"/>]; otherwise, <c>false</c>.
        /// </returns>
        public override bool Contains(string name)
        {
            // A name found only in the database is pulled into the cache as a side effect, so
            // Remove(string) can then find it locally.
            if (CurrentElements.Any(p => p.Name == name))
                return true;
            using (var ctx = CreateSafeDataContext<DataContext>())
            {
                var found = ctx.Tenants.FirstOrDefault(p => p.Name == name);
                if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                    return false;
                CurrentElements.Add(found);
                return true;
            }
        }

        public bool Contains(ITenant item)
        {
            return Contains(Guard.ArgumentNotNull(item, "item").ObjectId);
        }

        /// <summary>
        /// Copies to.
        /// </summary>
        /// <param name="array">The array.</param>
        /// <param name="arrayIndex">Index of the array.</param>
        public void CopyTo(ITenant[] array, int arrayIndex)
        {
            Guard.ArgumentNotNull(array, "array");
            // The guard allows indexes past the array end, so the capacity check below is what
            // protects the writes.
            Guard.ArgumentIsInRange(arrayIndex, 0, array.Length + Count, null);
            // Example: with 5 elements, 1 deleted and index 2, this computes 2 + 4 - 1 = 5,
            // compared against the array length.
            if (arrayIndex + (Count - DeletedElements.Count) - 1 > array.Length)
                throw new IndexOutOfRangeException();
            // The enumerator merges database rows with unsaved tenants minus deletions, so the
            // number copied can differ from Count.
            using (var e = GetEnumerator())
                while (e.MoveNext())
                    array[arrayIndex++] = e.Current;
        }

        /// <summary>
        /// Creates the given <paramref name="name"/>.
        /// </summary>
        ///<param name="name"></param>
        /// <returns></returns>
        /// <exception cref="UnauthorizedAccessException"></exception>
        public ITenant Create(string name)
        {
            if (!CanCreate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantInsert);
            // The new tenant is not added to the collection; the caller must pass it to Add for it
            // to be tracked.
            return new Tenant(MetadataInstance) { Name = name };
        }

        /// <summary>Creates the data context.</summary>
        /// <returns></returns>
        protected override TContext CreateDataContext<TContext>()
        {
            // Every context is resolved from the container with the instance's connection string
            // as its string constructor argument.
            return Scope.Resolve<TContext>(new TypedParameter(typeof (string), MetadataInstance.ConnectionString));
        }

        /// <summary>
        /// Finds by <b>ObjectId</b> the object in the collection with the specified <c>objectId</c>
        /// </summary>
        /// <param name="objectId">The specified <c>objectId</c>.</param>
        /// <returns></returns>
        public ITenant Find(Guid objectId)
        {
            var found = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
            if (found != null)
                return found;
            using (var ctx = CreateSafeDataContext<DataContext>())
            {
                found = ctx.Tenants.Find(objectId);
                // Unlike the id indexer, a tenant marked for deletion is reported as absent even
                // though its row still exists.
                if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                    return null;
                CurrentElements.Add(found);
            }
            return found;
        }

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>
        /// A <see cref="IEnumerator"/> that can be used to iterate through the collection.
        /// </returns>
        /// <filterpriority>1</filterpriority>
        public IEnumerator<ITenant> GetEnumerator()
        {
            using (var ctx = CreateSafeDataContext<DataContext>())
            {
                // Database rows come first; only cached tenants with UniqueId 0, never saved, are
                // added, matched by ObjectId, and pending deletions are removed. The list is
                // materialised before the context is disposed.
                return ctx.Tenants.ToList().Union<Tenant>(CurrentElements.Where(p => p.UniqueId == 0), new ObjectIdEqualityComparer()).Except<Tenant>(DeletedElements, new ObjectIdEqualityComparer()).GetEnumerator();
            }
        }

        /// <summary>
        /// Refreshes items stored in the repository for the current instance
        /// </summary>
        /// <param name="enforceRefresh"></param>
        /// <exception cref="PendingChangesException">Found pending changes</exception>
        /// <exception cref="UnauthorizedAccessException">Access denied</exception>
        public override void Refresh(bool enforceRefresh = false)
        {
            if (!CanRead)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);
            // Without enforceRefresh, unsaved additions or removals would be silently lost, so the
            // call is refused instead.
            if (!enforceRefresh && HasPendingChanges)
                throw new PendingChangesException(GetType());
            if (IsReadOnly)
                throw new ReadOnlyException();
            try
            {
                // The read-only flag is held while the cache is rebuilt and released in finally
                // even if the query fails.
                SetReadOnly(true);
                DeletedElements.Clear();
                CurrentElements.Clear();
                using (var ctx = CreateDataContext<DataContext>())
                    CurrentElements.AddRange(ctx.Tenants);
            }
            finally
            {
                SetReadOnly(false);
            }
        }

        /// <summary>Removes the specified key.</summary>
        /// <param name="objectId">The <c>objectId</c> of the collection element to remove.</param>
        public override bool Remove(Guid objectId)
        {
            if (!Contains(objectId))
                throw new EntityNotFoundException(objectId);
            // Contains may have just loaded the tenant into the cache, so this lookup finds it
            // there.
            return InternalRemove(CurrentElements.FirstOrDefault(p => p.ObjectId == objectId));
        }

        /// <summary>
        /// Removes the dataentity with the specified name
        /// </summary>
        /// <param name="name">The name.</param>
        /// <returns></returns>
        /// <exception cref="EntityNotFoundException"></exception>
        public override bool Remove(string name)
        {
            if (!Contains(name))
                throw new EntityNotFoundException(name);
            return InternalRemove(CurrentElements.FirstOrDefault(p => p.Name == name));
        }

        public bool Remove(ITenant item)
        {
            return Remove(Guard.ArgumentNotNull(item, "item").ObjectId);
        }

        /// <summary>Saving is not supported for this collection.</summary>
        public override Task SaveAsync()
        {
            throw new NotSupportedException();
        }

        private bool InternalRemove(ITenant toBeDeleted)
        {
            var tenant = Guard.ArgumentIsOfType<Tenant>(toBeDeleted);
            // Built-in tenants can never be removed.
            if (tenant.IsBuiltIn)
                throw new InvalidOperationException(Resources.Error_BuiltInMustNotBeRemoved);
            // A tenant with UniqueId 0 was never saved, so dropping it from the cache is enough;
            // stored ones are remembered as deleted.
            if (tenant.UniqueId != 0)
                DeletedElements.Add(tenant);
            CurrentElements.Remove(tenant);
            return true;
        }
    }
}
