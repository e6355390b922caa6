/*
 * Keeps a cached collection of custom-function entities in two in-memory lists, CurrentElements
 * and DeletedElements, backed by a DataContext that is resolved from an Autofac lifetime scope.
 * Lookups by name check the current list first. On a miss they query the database, and a row they
 * find is added to the current list unless a deleted entry has the same name. Add and Remove move
 * items between the two lists, and Refresh discards both lists and reloads every row. SaveAsync
 * runs the inherited Save on a thread-pool task.
 */
using System;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;

namespace braraVio.Metadata.Entity
{
    public class CustomFunctions : EntityCollectionBase<CustomFunction, DataContext>, ICustomFunctions
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(CustomFunctions));

        /// <summary>
        /// The connection string of MetadataInstance is passed as a typed string parameter, so the
        /// scope builds a context bound to that connection rather than a default one.
        /// </summary>
        protected override TContext CreateDataContext<TContext>() => Scope.Resolve<TContext>(
                new TypedParameter(typeof(string), ((IContextReference)MetadataInstance).ConnectionString));

        protected override ILog Logger => _logger;
        protected override ILifetimeScope Scope => ((IContextBase)MetadataInstance).Scope;

        public ICustomFunction this[Guid objectId] => base[objectId];

        public ICustomFunction this[string name]
        {
            get
            {
                var cacheEntity =
                    CurrentElements.FirstOrDefault(p => p.Name == name);
                if (cacheEntity != null)
                    return cacheEntity;
                using (var dataContext = CreateSafeDataContext<DataContext>())
                {
                    var dataEntity =
                        dataContext.CustomFunctions.FirstOrDefault(p => p.Name == name);

                    // The deleted list is checked only after the database query, so a function
                    // removed in memory but still stored throws not-found instead of being revived
                    // into the cache.
                    if (dataEntity == null || DeletedElements.Any(p => p.Name == name))
                        throw new EntityNotFoundException(name);

                    // Caching the loaded row means later name lookups return it without another
                    // query.
                    CurrentElements.Add(dataEntity);
                    return dataEntity;
                }
            }
        }

        public ICustomFunction this[ICustomFunction item] => base[item];

        public void Add(ICustomFunction customFunction)
        {
            var csharpFunction = customFunction.ArgumentIsOfType<CustomFunction>();

            // Duplicates are detected by ObjectId, not by name.
            if (Contains((ICustomFunction)csharpFunction))
                throw new DuplicateEntryException(csharpFunction.ObjectId);

            var deletedCustomFunction =
                DeletedElements.FirstOrDefault(p => p.ObjectId == csharpFunction.ObjectId);

            // Re-adding a deleted function takes it off the deleted list, so it is not held as
            // both current and deleted.
            if (deletedCustomFunction != null)
                DeletedElements.Remove(deletedCustomFunction);

            CurrentElements.Add(csharpFunction);
        }

        public override bool Contains(string name)
        {
            if (CurrentElements.Any(p => p.Name == name))
                return true;

            using (var dataContext = CreateSafeDataContext<DataContext>())
            {
                var dataEntity =
                    dataContext.CustomFunctions.FirstOrDefault(p => p.Name == name);

                if (dataEntity == null || DeletedElements.Any(p => p.Name == name))
                    return false;

                // A true result from the database also loads the row into CurrentElements, so this
                // check has a caching side effect that Remove(string) relies on.
                CurrentElements.Add(dataEntity);
                return true;
            }
        }

        public bool Contains(ICustomFunction item) =>
                    Contains(item.ArgumentNotNull(nameof(item)).ObjectId);

        public void CopyTo(ICustomFunction[] array, int arrayIndex)
        {
            array.ArgumentNotNull(nameof(array));
            arrayIndex.ArgumentIsInRange(0, array.Length + Count);

            if (arrayIndex + Count - DeletedElements.Count - 1 > array.Length)
                throw new IndexOutOfRangeException();

            using (var enumerator = GetEnumerator())
            {
                // Items are written from arrayIndex onward in enumeration order, advancing one
                // slot per item.
                while (enumerator.MoveNext())
                    array[arrayIndex++] = enumerator.Current;
            }
        }

        public new ICustomFunction Create(string name)
        {
            var newFunction = base.Create(name);
            // The new function is given this collection's MetadataInstance, which is where the
            // context reference and scope come from.
            newFunction.MetadataInstance = MetadataInstance;
            return newFunction;
        }

        public new ICustomFunction Find(Guid objectId)
        {
            return base.Find(objectId);
        }

        public new System.Collections.Generic.IEnumerator<ICustomFunction> GetEnumerator()
        {
            return base.GetEnumerator();
        }

        public override void Refresh(bool enforceRefresh = false)
        {
            // The checks run in this order: read permission, then pending changes (skipped when
            // enforceRefresh is true), then read-only state.
            if (!CanRead)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);
            if (!enforceRefresh && HasPendingChanges)
                throw new PendingChangesException(GetType());
            if (IsReadOnly)
                throw new ReadOnlyException();

            try
            {
                // While the lists are being reloaded, the collection is marked read-only, so both
                // Remove overloads throw. The finally block clears the flag even on failure, which
                // can leave the lists empty after a logged and rethrown error.
                SetReadOnly(this, true);
                DeletedElements.Clear();
                CurrentElements.Clear();
                using (var dataContext = CreateSafeDataContext<DataContext>())
                {
                    CurrentElements.AddRange(dataContext.CustomFunctions);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(ex, Resources.Error_FailedRefreshing);
                throw;
            }
            finally
            {
                SetReadOnly(this, false);
            }
        }

        public bool Remove(ICustomFunction customFunction)
        {
            customFunction = customFunction.ArgumentNotNull(nameof(customFunction));
            return Remove(customFunction.ObjectId);
        }

        public override bool Remove(Guid objectId)
        {
            if (!CanDelete)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);
            if (IsReadOnly)
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);

            // Removing an id that is not present counts as success and returns true.
            if (!Contains(objectId))
                return true;

            return base.Remove(objectId);
        }

        public override bool Remove(string name)
        {
            if (!CanDelete)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);
            if (IsReadOnly)
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);

            // If the name exists only in the database, this call loads it into CurrentElements, so
            // the cache lookup below finds it.
            if (!Contains(name))
                return true;

            var cacheEntity = CurrentElements.FirstOrDefault(p => p.Name == name);

            if (cacheEntity == null)
                return true;

            var result = CurrentElements.Remove(cacheEntity);
            if (result)
            {
                // Only entities with a nonzero UniqueId are recorded as deleted; one with zero is
                // simply dropped from the cache.
                if (cacheEntity.UniqueId != 0)
                    DeletedElements.Add(cacheEntity);
            }

            return result;
        }

        public override async Task SaveAsync() => await Task.Run(() => Save());
    }
}
