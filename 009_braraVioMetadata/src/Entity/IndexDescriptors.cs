/*
 * Keeps the index descriptors of one owner table, chosen by Owner.ObjectId, in a list of current
 * elements and a list of deleted elements, both inherited from the ordered collection base.
 * Refresh reloads the current list from the data context, sorted by Position. It refuses to run
 * while changes are pending unless forced. The name lookup can pull a stored descriptor into the
 * current list, and the name indexer and Remove(string) rely on that. Add numbers entries by their
 * order, removal closes the gap, and only descriptors that were already stored are kept for
 * deletion.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using System.Linq.Expressions;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Common.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
    /// <summary>
    ///     Diese Klasse definiert eine Liste von Metadaten-Indexen.
    /// </summary>
    public class IndexDescriptors : OrderedEntityCollectionBase<IndexDescriptor, DataContext>, IIndexDescriptors
    {
        private static readonly ILog _logger = typeof(IndexDescriptor).Logger();

        /// <summary>
        /// With initialize set to false the collection stays empty until Refresh is called, which
        /// needs read permission.
        /// </summary>
        public IndexDescriptors(ITableDescriptor owner, bool initialize = true)
        {
            Owner = owner;

            if (initialize)
            {
                Refresh();
            }
        }

        public IIndexDescriptor this[Guid objectId] => base[objectId];

        public IIndexDescriptor this[string name]
        {
            get
            {
                // This Contains call may load the descriptor from the database into
                // CurrentElements, so the FirstOrDefault below can find an entry that was not
                // loaded before.
                if (!Contains(name))
                {
                    throw new EntityNotFoundException(name);
                }

                return CurrentElements.FirstOrDefault(p => p.Name == name);
            }
        }

        protected override ILog Logger => _logger;

        /// <summary>
        ///     Ruft das Eltern-Objekt ab.
        /// </summary>
        /// <value>Ein <see cref="ITableDescriptor" />.</value>
        public ITableDescriptor Owner { get; }

        protected override Autofac.ILifetimeScope Scope => MetadataInstance.Scope;

        public void Add(IIndexDescriptor item)
        {
            item = item.ArgumentNotNull(nameof(item));

            if (Contains(item))
            {
                throw new DuplicateEntryException(item.ObjectId);
            }

            // Position is zero-based and equals the count before the insert, so an item added to a
            // list of three gets position 3 and becomes last.
            item.Position = CurrentElements.Count;
            CurrentElements.Add(item.ArgumentIsOfType<IndexDescriptor>());
        }

        public bool Contains(IIndexDescriptor item) => base.Contains(item.ArgumentIsOfType<IndexDescriptor>());

        public void CopyTo(IIndexDescriptor[] array, int arrayIndex)
        {
            array.ArgumentNotNull(nameof(array));
            arrayIndex.ArgumentIsInRange(0, array.Length + Count);

            if (arrayIndex + Count - DeletedElements.Count - 1 > array.Length)
            {
                throw new IndexOutOfRangeException();
            }

            // Elements are written one after another from arrayIndex on, in the order the base
            // enumerator yields them.
            using var enumerator = GetEnumerator();
            while (enumerator.MoveNext())
            {
                array[arrayIndex++] = enumerator.Current;
            }
        }

        public override bool Contains(string name)
        {
            // A match in memory is enough, and no database query is made.
            if (CurrentElements.Any(p => p.Name == name))
            {
                return true;
            }

            using (var context = CreateSafeDataContext<DataContext>())
            {
                var found = context.IndexDescriptors.FirstOrDefault(p => p.TableObjectId == Owner.ObjectId &&
                                                                         p.Name == name)?.LoadTranslations<IndexDescriptor>(context);

                // A stored descriptor with this name still counts as missing if it was deleted
                // here. It also counts as missing if its ObjectId is already loaded, which can
                // only mean that the loaded copy now carries another name.
                if (found is null || DeletedElements.Any(p => p.ObjectId == found.ObjectId) ||
                    CurrentElements.Any(p => p.ObjectId == found.ObjectId))
                {
                    return false;
                }

                CurrentElements.Add(found);

                return true;
            }
        }

        public IIndexDescriptor Create(string name)
        {
            var result = base.Create(name);
            // The new descriptor gets this collection's metadata instance and owner table ID, so
            // its own data contexts use the same connection string and its save goes to the same
            // table.
            result.MetadataInstance = MetadataInstance;
            result.TableObjectId = Owner.ObjectId;

            return result;
        }

        protected override TContext CreateDataContext<TContext>() => Scope.Resolve<TContext>(
            new TypedParameter(typeof(string), MetadataInstance.ConnectionString));

        /// <summary>
        ///     Ruft das Element mit der entsprechenden ID ab.
        /// </summary>
        /// <param name="objectId">Die ID des gesuchten Objektes.</param>
        /// <returns>Ein <see cref="IIndexDescriptor" />.</returns>
        public IIndexDescriptor Find(Guid objectId) => base.Find(objectId);

        public IEnumerator<IIndexDescriptor> GetEnumerator() => base.GetEnumerator();

        public override void Refresh(bool enforceRefresh = false)
        {
            if (!CanRead)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);
            }

            if (!enforceRefresh && HasPendingChanges)
            {
                throw new PendingChangesException(GetType());
            }

            try
            {
                // The read-only state holds only during the reload, and the finally block lifts it
                // even when the query throws.
                SetReadOnly(true);
                CurrentElements.Clear();
                DeletedElements.Clear();

                using (var context = CreateSafeDataContext<DataContext>())
                {
                    // Only descriptors of the owner table are loaded, and the ascending Position
                    // order gives the list its order.
                    CurrentElements.AddRange(context.IndexDescriptors.Where(p => p.TableObjectId == Owner.ObjectId)
                        .OrderBy(o => o.Position));
                }
            }
            finally
            {
                SetReadOnly(false);
            }
        }

        public override bool Remove(Guid objectId)
        {
            // Removing an ID that is not present reports success, and so does an ID that Contains
            // finds but that is not in CurrentElements.
            if (!Contains(objectId))
            {
                return true;
            }

            var item = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);

            if (item is null)
            {
                return true;
            }

            var result = CurrentElements.Remove(item);
            // This call runs with the removed item's position up to int.MaxValue, so it covers
            // every later position.
            ShiftDown(item.Position, int.MaxValue, 1);

            // UniqueId comes from the output parameter of the insert procedure when a descriptor
            // is saved. A descriptor that was never saved keeps the default and is simply dropped
            // instead of being marked for deletion.
            if (result && item.UniqueId != default)
            {
                DeletedElements.Add(item);
            }

            return result;
        }

        public override bool Remove(string name)
        {
            if (!Contains(name))
            {
                return true;
            }

            var item = CurrentElements.FirstOrDefault(p => p.Name == name);

            if (item is null)
            {
                return true;
            }

            var result = CurrentElements.Remove(item);
            // This follows the same path as removal by ID, except that the item is matched by
            // name.
            ShiftDown(item.Position, int.MaxValue, 1);

            if (result && item.UniqueId != default)
            {
                DeletedElements.Add(item);
            }

            return result;
        }

        /// <summary>
        /// The descriptor is removed by its ObjectId, so any instance with the same ID is treated
        /// as the same entry.
        /// </summary>
        public bool Remove(IIndexDescriptor item) => Remove(item.ArgumentNotNull(nameof(item)).ObjectId);
    }
}
