/*
 * Keeps the field descriptors of one table descriptor as a lazily filled in-memory set
 * (CurrentElements) over the database, with removed items held in DeletedElements until a save.
 * Lookups by name or position check CurrentElements first, then query a DataContext filtered by
 * Owner.ObjectId and cache any hit. Count and enumeration merge database rows with unsaved items
 * (UniqueId 0) and leave out deleted ones. Create only builds a descriptor through the Autofac
 * scope; Add attaches it. Save and SaveAsync write deletions and then changed items to a context,
 * and clear DeletedElements only when they succeed.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Entity;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
    public class FieldDescriptors : OrderedEntityCollectionBase<FieldDescriptor, DataContext>, IFieldDescriptors
    {
        #region Instance Members

        /// <summary>
        /// These four permissions all return true here, so the permission checks in Create and Save
        /// do not throw unless a subclass overrides them.
        /// </summary>
        public override bool CanCreate => true;

        public override bool CanDelete => true;

        public override bool CanRead => true;

        public override bool CanUpdate => true;

        #endregion

        #region Public Properties

        public new IFieldDescriptor this[Guid objectId] => base[objectId];

        public new IFieldDescriptor this[string name]
        {
            get
            {
                // Contains may load a matching database row into CurrentElements, so the lookup
                // after it finds that row too; an unknown name or a deleted row throws
                // EntityNotFoundException.
                if (Contains(name)) return CurrentElements.FirstOrDefault(p => p.Name == name);
                throw new EntityNotFoundException(name);
            }
        }

        /// <summary>
        /// The argument is used only for its ObjectId, so the result is the collection's own
        /// instance for that id, which need not be the object passed in.
        /// </summary>
        public new IFieldDescriptor this[IFieldDescriptor item] => base[((IDataEntityBase) Guard.ArgumentIsOfType<IFieldDescriptor>(item)).ObjectId];

        /// <value>The item.</value>
        public new IFieldDescriptor this[int index]
        {
            get
            {
                // The upper bound comes from Count, so each indexed read costs one count query
                // before it searches.
                Guard.ArgumentIsInRange(index, 0, Count - 1, null);

                var found = CurrentElements.FirstOrDefault(p => p.Position == index);

                if (found != null) return found;

                using var context = CreateSafeDataContext<DataContext>();

                // On a cache miss the database is searched by Position for this owner; a row that
                // is already marked deleted throws instead of being returned.
                found = context.FieldDescriptors.FirstOrDefault(p => p.TableObjectId == Owner.ObjectId &&
                                                                     p.Position == index);

                if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                    throw new EntityNotFoundException(index);

                // Caching the row means later index or name lookups are answered from memory.
                CurrentElements.Add(found);

                return found;
            }
        }

        /// <summary>
        ///     Returns the number of elements currently contained in this collection.
        /// </summary>
        /// <returns>Number of items in his collection.</returns>
        public override int Count
        {
            get
            {
                using var context = CreateSafeDataContext<DataContext>();

                // Rows loaded from the database have a nonzero UniqueId and are already in the
                // database count, so only unsaved items are added. Example: 5 stored rows, 2 new
                // unsaved items and 1 deletion give 5 + 2 - 1 = 6.
                var count = context.FieldDescriptors.Count(c => c.TableObjectId == Owner.ObjectId) +
                            CurrentElements.Count(p => p.UniqueId == 0) - DeletedElements.Count;

                // Return count

                return count;
            }
        }

        /// <summary>
        ///     Specifies Logger/Diagnostics object to use.
        /// </summary>
        /// <value>The logger.</value>
        protected override ILog Logger => _logger;

        /// <summary>
        ///     Specifies the metadata instance that this collection was created from.
        /// </summary>
        /// <value>The owners.</value>
        public ITableDescriptor Owner { get; set; }

        /// <summary>
        /// The scope comes from MetadataInstance, so MetadataInstance must be set before Create or
        /// CreateDataContext run.
        /// </summary>
        protected override ILifetimeScope Scope => ((IContextBase) MetadataInstance).Scope;

        #endregion

        #region Instance Methods

        public void Add(IFieldDescriptor item)
        {
            // Only the concrete FieldDescriptor type is accepted; it is given this collection's
            // MetadataInstance so it resolves the same scope and connection string.
            var val = Guard.ArgumentIsOfType<FieldDescriptor>(item);
            val.MetadataInstance = MetadataInstance;

            base.Add(val);
        }

        /// <summary>
        /// Replaces the whole contents rather than appending: pending deletions and cached items
        /// are discarded, and every supplied descriptor takes this collection's MetadataInstance.
        /// </summary>
        internal void AddRange(ICollection<FieldDescriptor> collection)
        {
            foreach (var fieldDescriptor in collection)
            {
                fieldDescriptor.MetadataInstance = MetadataInstance;
            }

            CurrentElements.Clear();
            DeletedElements.Clear();
            CurrentElements.AddRange(collection);
        }

        /// <summary>
        /// Besides answering, this loads a matching database row into CurrentElements, which the
        /// name indexer and GetItemPosition rely on.
        /// </summary>
        public override bool Contains(string name)
        {
            var val = from p in CurrentElements
                      where p.Name == name
                      select p;

            if (val.Any())
                return true;

            using var context = CreateSafeDataContext<DataContext>();

            var found = context.FieldDescriptors.FirstOrDefault(p => p.TableObjectId == Owner.ObjectId &&
                                                                     p.Name == name);

            // A row that is still in the database but pending deletion counts as absent.
            if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                return false;

            CurrentElements.Add(found);

            return true;
        }

        #region IFieldDescriptors Members

        public new bool Contains(IFieldDescriptor item)
        {
            item = Guard.ArgumentNotNull(item, nameof(item));

            return base.Contains(((IDataEntityBase) item).ObjectId);
        }

        public new void CopyTo(IFieldDescriptor[] array, int arrayIndex)
        {
            Guard.ArgumentNotNull(array, nameof(array));
            Guard.ArgumentIsInRange(arrayIndex, 0, array.Length + Count, null);

            if (arrayIndex + Count - DeletedElements.Count - 1 > array.Length)
                throw new IndexOutOfRangeException();

            // Copying goes through the enumerator, so it runs a database query and copies the
            // merged, deletion-filtered sequence.
            foreach (var element in this)
                array[arrayIndex++] = element;
        }

        #endregion

        public IFieldDescriptor Create(string name)
        {
            // Shortcut for an AnsiString field whose SqlName equals name, with string length 0 and
            // position -1.
            return Create(name, PropertyType.AnsiString);
        }

        /// <summary>
        /// Creates the specified name.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="type">The type.</param>
        /// <param name="stringLength">Length of the string.</param>
        /// <param name="position">The position.</param>
        public IFieldDescriptor Create(
            string name,
            PropertyType type,
            int stringLength = 0,
            int position = -1)
        {
            return Create(name, name, type, stringLength, position);
        }

        /// <summary>
        /// Creates the specified name.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="sqlName">Name of the SQL.</param>
        /// <param name="type">The type.</param>
        /// <param name="stringLength">Length of the string.</param>
        /// <param name="position">The position.</param>
        public IFieldDescriptor Create(
            string name,
            string sqlName,
            PropertyType type,
            int stringLength = 0,
            int position = -1)
        {
            if (!CanCreate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantInsert);

            // The new descriptor is not added to the collection; the caller must pass it to Add
            // for it to be counted or saved.
            var val = Scope.Resolve<FieldDescriptor>();

            val.MetadataInstance = MetadataInstance;
            val.TableObjectId = Owner.ObjectId;
            val.Name = name;
            val.Position = position;
            val.SqlName = sqlName;
            val.StringLength = stringLength;
            val.ValueType = type;

            return val;
        }

        /// <summary>
        ///     Creates the data context.
        /// </summary>
        /// <typeparam name="TContext">The type of the t context.</typeparam>
        protected override TContext CreateDataContext<TContext>()
        {
            // Each context is resolved with the metadata connection string passed as a typed
            // string constructor parameter.
            return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
        }

        public int GetItemPosition(IFieldDescriptor item)
        {
            return base.GetItemPosition(Guard.ArgumentIsOfType<FieldDescriptor>(item));
        }

        /// <summary>
        /// Retrieves the index of the item corresponding to the specified name.
        /// </summary>
        public override int GetItemPosition(string name)
        {
            // Calling Contains first loads a database-only field, so its position is found; an
            // absent name returns -1.
            if (!Contains(name)) return -1;

            return CurrentElements.FirstOrDefault(p => p.Name == name)?.Position ?? -1;
        }

        public int MoveItem(IFieldDescriptor item, int targetPosition, bool inserting = false)
        {
            return base.MoveItem(Guard.ArgumentIsOfType<FieldDescriptor>(item), targetPosition, inserting);
        }

        public bool Remove(IFieldDescriptor item)
        {
            // Removal goes by ObjectId, so any instance with the same id removes the collection's
            // item.
            return Remove(((IDataEntityBase) Guard.ArgumentNotNull(item, nameof(item))).ObjectId);
        }

        /// <summary>
        /// Finds an entity given its persistent identity and can return <see langword="null" />.
        /// </summary>
        /// <param name="objectId">The object ID.</param>
        public new IFieldDescriptor Find(Guid objectId)
        {
            return base.Find(objectId);
        }

        /// <returns>
        ///     An <see cref="T:System.Collections.Generic.IEnumerator`1" /> that can be used to iterate through the
        ///     collection.
        /// </returns>
        public virtual new IEnumerator<IFieldDescriptor> GetEnumerator()
        {
            using var context = CreateSafeDataContext<DataContext>();

            // Rows are materialized with ToList while the context is still open, with
            // LookupValuesInstance loaded eagerly. Union keeps the first instance for each
            // ObjectId, so stored fields come back as fresh database instances rather than the
            // cached ones; unsaved items are appended, and deleted ids are removed with Except.
            return context.FieldDescriptors
                .Where(p => p.TableObjectId == Owner.ObjectId)
                .Include(i => i.LookupValuesInstance)
                .ToList()
                .Union<FieldDescriptor>(CurrentElements.OfType<FieldDescriptor>()
                    .Where(p => p.UniqueId == 0), new ObjectIdEqualityComparer())
                .Except<FieldDescriptor>(DeletedElements.OfType<FieldDescriptor>(), new ObjectIdEqualityComparer())
                .GetEnumerator();
        }

        public override void Refresh(bool enforceRefresh = false)
        {
            // Unsaved changes block a reload unless enforceRefresh is true, because the reload
            // discards them.
            if (!enforceRefresh && HasPendingChanges)
                throw new PendingChangesException(GetType());

            if (IsReadOnly)
                throw new ReadOnlyException();

            try
            {
                // The collection is read-only while it reloads; the finally block makes it
                // writable again even if the query throws.
                SetReadOnly(this, true);

                CurrentElements.Clear();
                DeletedElements.Clear();

                using var context = CreateSafeDataContext<DataContext>();

                // Reloaded rows are ordered by Position, so CurrentElements follows the stored
                // order.
                CurrentElements.AddRange(context.FieldDescriptors
                    .Where(p => p.TableObjectId == Owner.ObjectId)
                    .OrderBy(o => o.Position));
            }
            finally
            {
                SetReadOnly(this, false);
            }
        }

        public override bool Remove(string name)
        {
            return Remove(name, p => p.Name == name);
        }

        internal void Save(DataContext context, bool saveChanges = false)
        {
            _logger.Debug("Saving to data context");

            if (!CanUpdate)
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);

            try
            {
                if (DeletedElements.Any())
                {
                    if (!CanDelete)
                        throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);

                    // Deleted items are only marked Deleted on the context; writing them is left
                    // to whoever saves the context.
                    foreach (var element in DeletedElements)
                        context.Entry(element).State = EntityState.Deleted;
                }

                // Stored rows not yet loaded are pulled in first, so Ungap and the save loop work
                // on every field of the table, not only the ones already read.
                foreach (var element in context.FieldDescriptors
                    .Where(p => p.TableObjectId == Owner.ObjectId)
                    .OrderBy(o => o.Position))
                    if (!CurrentElements.Any(p => p.ObjectId == element.ObjectId) &&
                        !DeletedElements.Any(p => p.ObjectId == element.ObjectId))
                        CurrentElements.Add(element);

                Ungap();

                // New items (UniqueId 0) are saved even when not flagged as modified.
                foreach (var field in CurrentElements.Where(p => p.IsModified || p.UniqueId == 0))
                    field.Save(context);

                // DeletedElements is cleared only after every step has succeeded; on an exception
                // it is kept, the error is logged and then rethrown.
                DeletedElements.Clear();
            }
            catch (Exception ex)
            {
                _logger.Error(ex, Resources.Error_FailedSavingEntity);

                throw;
            }
        }

        public override async Task SaveAsync<TContext>(TContext context)
        {
            var candidate = Guard.ArgumentIsOfType<DataContext>(context);
            // An already open connection means the caller owns the connection and its transaction;
            // otherwise this method opens it, begins a transaction, commits it and closes the
            // connection.
            var initialized = candidate.Database.Connection.State == ConnectionState.Open;

            try
            {
                if (!initialized)
                {
                    await candidate.Database.Connection.OpenAsync();
                    candidate.Database.BeginTransaction();
                }

                if (DeletedElements.Any())
                    foreach (var element in DeletedElements)
                        await element.RemoveAsync(candidate);

                // Only items flagged IsModified are written on this path.
                foreach (var element in CurrentElements)
                    if (element.IsModified)
                        await element.SaveAsync(candidate);

                if (!initialized)
                    candidate.Database.CurrentTransaction?.Commit();

                DeletedElements.Clear();
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED saving FieldDescriptors collection");
                // Any failure rolls back the context's current transaction, including one the
                // caller began, before rethrowing.
                candidate.Database.CurrentTransaction?.Rollback();

                throw;
            }
            finally
            {
                // The connection is closed only if this method opened it.
                if (!initialized)
                    candidate.Database.Connection.Close();
            }
        }

        public void SetMetadataInstance(IMetadataContext context)
        {
            // Only the collection's reference changes; descriptors already held keep the instance
            // they were given.
            MetadataInstance = context;
        }

        public void SetOrder(IFieldDescriptor[] items)
        {
            // Enumerable.Cast throws InvalidCastException during ToArray if any element is not a
            // concrete FieldDescriptor.
            base.SetOrder(items.Cast<FieldDescriptor>().ToArray());
        }

        #endregion

        #region Construction, Initialization and Cleanup

        public FieldDescriptors(ITableDescriptor owner, bool initialize = true)
        {
            // Owner is assigned before Refresh because the reload filters on Owner.ObjectId.
            Owner = owner;

            // Passing initialize as false skips the immediate database load, for example when
            // AddRange will supply the contents.
            if (initialize)
                Refresh();
        }

        #endregion Construction, Initialization and Cleanup

        #region Private Members

        // ReSharper disable once InconsistentNaming
        private static readonly ILog _logger = typeof(FieldDescriptors).Logger();

        #endregion Private Members
    }
}
