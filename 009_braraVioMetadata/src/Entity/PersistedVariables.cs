/*
 * Keeps an in-memory view of persisted variables on top of the database. CurrentElements caches
 * variables already loaded or added, and DeletedElements holds variables marked for removal.
 * Lookups by id or name check the cache first, then fall back to a query that also loads
 * ValueEntries, and cache any hit. Enumeration re-reads the table each time, merges the cache and
 * drops pending deletions, while Refresh clears both lists and reloads every variable. Data
 * contexts come from the metadata context's Autofac scope and connection string, so that context
 * must be set before any database access.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using log4net;
using braraVio.Common;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
    /// <summary>
    /// Represents a set of <see cref="PersistedVariable"/>s attached to a <see cref="IMetadataContext"/> instance.
    /// </summary>
    public class PersistedVariables : EntityCollectionBase<PersistedVariable, DataContext>, IPersistedVariables
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(PersistedVariables));

        #region Properties

        /// <summary>
        /// Gets a variable by its <see cref="Guid"/>.
        /// </summary>
        /// <param name="objectId">The <see cref="Guid"/> of the object to query.</param>
        /// <returns>An <see cref="IPersistedVariable"/> value.</returns>
        public new IPersistedVariable this[Guid objectId] => base[objectId];

        /// <inheritdoc />
        protected override ILog Logger => _logger;

        /// <inheritdoc />
        protected override ILifetimeScope Scope => MetadataInstance.Scope;

        #endregion

        #region Metadata

        /// <summary>
        /// Initializes a new instance of <see cref="PersistedVariables"/>.
        /// </summary>
        public PersistedVariables()
        {
        }

        /// <summary>
        /// Binds the collection to the metadata context whose Scope and ConnectionString are used
        /// to build each DataContext.
        /// </summary>
        internal PersistedVariables(IMetadataContext context) => MetadataInstance = context;

        #endregion

        #region Overrides

        /// <inheritdoc />
        public void Add(IPersistedVariable item) => base.Add(item.ArgumentIsOfType<PersistedVariable>());

        /// <inheritdoc />
        public override bool Contains(Guid objectId)
        {
            // A cached match answers without opening a data context.
            if (CurrentElements.Any(p => p.ObjectId == objectId)) return true;

            using var c = CreateSafeDataContext<DataContext>();
            // ValueEntries is loaded eagerly so the entity still carries its values once this
            // short-lived context is disposed.
            var found = c.PersistedVariables.Include("ValueEntries").FirstOrDefault(p => p.ObjectId == objectId);
            // A row that is pending deletion counts as absent even though it still exists in the
            // database.
            if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                return false;

            // Caching the hit keeps later lookups for the same id in memory.
            CurrentElements.Add(found);
            return true;
        }

        /// <inheritdoc />
        public override bool Contains(string name)
        {
            if (CurrentElements.Any(p => p.Name == name)) return true;

            using var c = CreateSafeDataContext<DataContext>();
            var found = c.PersistedVariables.Include("ValueEntries").FirstOrDefault(p => p.Name == name);
            if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                return false;

            CurrentElements.Add(found);
            return true;
        }

        /// <inheritdoc />
        public bool Contains(IPersistedVariable pvariable)
        {
            // Null is rejected before ObjectId is read.
            pvariable = pvariable.ArgumentNotNull("variable");
            return base.Contains(pvariable.ObjectId);
        }

        /// <inheritdoc />
        public void CopyTo(IPersistedVariable[] array, int arrayIndex)
        {
            array.ArgumentNotNull(nameof(array));
            arrayIndex.ArgumentIsInRange(0, array.Length + Count);

            // Rejects copies that cannot fit once pending deletions are subtracted from Count. For
            // example, with Count 4, no deletions and index 1 into a 5-element array, 1 + 4 - 0 -
            // 1 = 4 is not above 5, so copying proceeds.
            if ((arrayIndex + Count) - DeletedElements.Count - 1 > array.Length)
                throw new IndexOutOfRangeException();

            // Items come from GetEnumerator, so the copy reflects a fresh database read merged
            // with the cache.
            using var e = GetEnumerator();
            while (e.MoveNext())
                array[arrayIndex++] = e.Current;
        }

        /// <inheritdoc />
        public new IPersistedVariable Create(string name) => base.Create(name);

        /// <inheritdoc />
        protected override TContext CreateDataContext<TContext>() => Scope.Resolve<TContext>(
            new TypedParameter(typeof(string), MetadataInstance.ConnectionString));

        /// <inheritdoc />
        IPersistedVariable Data.Contracts.Collections.IDataCollection<IPersistedVariable>.Find(Guid objectId) => base.Find(objectId);

        /// <inheritdoc />
        public new IEnumerator<IPersistedVariable> GetEnumerator()
        {
            using var context = CreateDataContext<DataContext>();
            // ToList runs the query while the context is still open. Union keeps the first of two
            // items the comparer deems equal, so the database copy is the one yielded.
            var variables = context.PersistedVariables.OrderBy(o => o.Name).ToList()
                .Union<PersistedVariable>(CurrentElements.OfType<PersistedVariable>(), new ObjectIdEqualityComparer())
                .Except<PersistedVariable>(DeletedElements.OfType<PersistedVariable>(), new ObjectIdEqualityComparer());
            return variables.GetEnumerator();
        }

        /// <inheritdoc />
        public override void Refresh(bool enforceRefresh = false)
        {
            if (!CanRead)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);

            // Reloading would discard pending changes, so it is refused unless enforceRefresh is
            // set.
            if (!enforceRefresh && HasPendingChanges)
                throw new Data.Contracts.Diagnostics.PendingChangesException(GetType());

            try
            {
                // The collection stays read-only while both lists are rebuilt, and the finally
                // block clears the flag even when loading fails.
                SetReadOnly(this, true);
                CurrentElements.Clear();
                DeletedElements.Clear();

                using var context = CreateDataContext<DataContext>();
                // Pending deletions are forgotten here because DeletedElements was cleared above.
                CurrentElements.AddRange(context.PersistedVariables.Include("ValueEntries"));
            }
            catch (Exception ex)
            {
                _logger.Error(ex, Resources.Error_FailedRefreshing);
                throw;
            }
            finally { SetReadOnly(this, false); }
        }

        /// <inheritdoc />
        public bool Remove(IPersistedVariable item)
        {
            var objectId = item.ArgumentNotNull(nameof(item)).ObjectId;
            // Contains runs first, which can pull the item from the database into CurrentElements
            // before base.Remove acts on it.
            return !Contains(objectId) || base.Remove(objectId);
        }

        #endregion
    }
}
