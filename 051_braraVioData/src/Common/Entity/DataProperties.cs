/*
 * Keeps a stored group of DataProperty items for one owner entity and mirrors them in an
 * observable in-memory list, InternalProperties. Lookups look in that list first and otherwise
 * open a short-lived context to query or load from the database. Stored items removed locally are
 * remembered in DeletedProperties, so that reloads, lookups and Count hide them until a save or
 * refresh clears that list. The list's change handler keeps each item's PropertyChanged
 * subscription and the dirty flag in step. Saving either sends the whole list as a table-valued
 * parameter to a stored procedure, or marks each entity Deleted, Modified or Added in a caller's
 * context through SaveProperties.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Data;
using System.Data.Entity;
using System.Data.Entity.Core;
using System.Data.Entity.Infrastructure;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Threading.Tasks;
using braraVio.Common.Collections;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using log4net;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.Data.Common.Entity
{
    /// <summary>
    /// Mapped to the PropertyGroups table; TContext is the DbContext type that every
    /// CreateSafeDataContext call in this class asks for.
    /// </summary>
    [Table("PropertyGroups")]
    public abstract class DataProperties<TContext> : DataEntityWithModificationInfo, IDataProperties where TContext : DbContext
    {
        /// <summary>
        /// Backing delegate for CollectionChanged, raised by the constructor's list handler after
        /// IsCollectionDirty has been set, so subscribers already see the collection as dirty.
        /// </summary>
        private event NotifyCollectionChangedEventHandler _collectionChanged;
        private static readonly ILog _logger = typeof(DataProperties<TContext>).Logger();

        /// <summary>
        /// Makes Dispose idempotent; the second and later calls return before touching the lists or
        /// the base.
        /// </summary>
        private bool _isDisposed;
        /// <summary>
        /// Zero means writable and any other value means read-only; CopyTo and Refresh swap it with
        /// Interlocked.Exchange for the length of the call and reset it to 0 in a finally block.
        /// </summary>
        protected int IsReadOnlyValue;
        public abstract void Save();

        public event NotifyCollectionChangedEventHandler CollectionChanged
        {
            add { this._collectionChanged += value; }
            remove { this._collectionChanged -= value; }
        }

        /// <summary>
        /// Looks in memory first, then runs a single-row query by ReferenceObjectId and name;
        /// neither step consults DeletedProperties.
        /// </summary>
        public IDataProperty this[string name]
        {
            get
            {
                Guard.ArgumentNotNull(name, nameof(name));

                var property = this.InternalProperties.FirstOrDefault(p => p.Name == name);
                if (property != null)
                {
                    return property;
                }

                using (var context = this.CreateSafeDataContext<TContext>())
                {
                    // The row comes from a context that is disposed on return and is not added to
                    // InternalProperties, which is why Add(name, value) goes on to call Find to
                    // get a loaded instance.
                    property = context.Set<DataProperty>().FirstOrDefault(p => p.ReferenceObjectId == this.ObjectId && p.Name == name);
                    if (property == null)
                    {
                        // Throws rather than returning null; Find is the lookup that returns null.
                        throw new EntityNotFoundException(name);
                    }
                    return property;
                }
            }
        }

        /// <summary>
        /// Unlike the name indexer, a miss here loads the whole collection into InternalProperties
        /// instead of querying a single row.
        /// </summary>
        public IDataProperty this[Guid objectId]
        {
            get
            {
                Guard.ArgumentNotNull(objectId, nameof(objectId));

                var property = this.InternalProperties.FirstOrDefault(p => p.ObjectId == objectId);
                if (property != null)
                {
                    return property;
                }

                using (var context = this.CreateSafeDataContext<TContext>())
                {
                    // Mark our disconnected object as unchanged
                    context.Entry(this).State = EntityState.Unchanged;

                    // Load the collection from the datastore
                    context.Entry(this).Collection(c => c.InternalProperties).Load();
                    // Load puts every stored row back into the list, including rows removed
                    // locally; dropping them again keeps removed items hidden, so the lookup below
                    // throws for them.
                    DropDeletedProperties();

                    // Get the exact item
                    property = this.InternalProperties.FirstOrDefault(p => p.ObjectId == objectId);

                    // throw if not found
                    if (property == null)
                    {
                        throw new EntityNotFoundException(objectId);
                    }

                    return property;
                }
            }
        }

        /// <summary>
        /// Resolves through item.ObjectId, so the result is the instance held or loaded by this
        /// group, which may differ from the item passed in.
        /// </summary>
        public IDataProperty this[IDataProperty item]
        {
            get
            {
                Guard.ArgumentNotNull(item, nameof(item));

                // return item
                return this[item.ObjectId];
            }
        }

        public string Comment { get; set; }

        [NotMapped]
        public int Count {
            get
            {
                // Every read opens a context and queries the database, and ToString reads this
                // too.
                using (var context = CreateSafeDataContext<TContext>())
                {
                    // Handle known discrepancies between server and client
                    var dbProperties = context.Set<DataProperty>().Where(p => p.ReferenceObjectId == this.ObjectId).ToList();
                    // UniqueId 0 marks items that have never been stored, so the database query
                    // cannot return them.
                    var addedProperties = this.InternalProperties.Where(p => p.UniqueId == 0).ToList();
                    // Example: the database holds A and B, C was added in memory and B was
                    // removed; the union gives A, B, C, and removing the DeletedProperties entries
                    // leaves 2.
                    return dbProperties.Union(addedProperties, new ObjectIdEqualityComparer()).Except(this.DeletedProperties, new ObjectIdEqualityComparer()).Count();
                }
            }
        }

        /// <summary>
        /// True when any item is new or flagged modified; removals alone do not count here, and
        /// show only through IsModified.
        /// </summary>
        public bool HasPendingChanges { get { return this.InternalProperties.Any(p => p.UniqueId == 0 || p.IsModified); } }

        public bool IsBuiltIn { get; set; }

        [NotMapped]
        public bool IsCollectionDirty { get; set; }

        /// <summary>
        /// The getter ORs in IsCollectionDirty, but the setter writes only the base flag, so
        /// setting false still reads true while the collection is dirty; the save and refresh paths
        /// clear both flags.
        /// </summary>
        public override bool IsModified
        {
            get
            {
                return base.IsModified || IsCollectionDirty;
            }
            set
            {
                base.IsModified = value;
            }
        }

        [NotMapped]
        public bool IsReadOnly => IsReadOnlyValue != 0;

        protected override ILog Logger => _logger;

        [MaxLength(250)]
        public override string Name { get; set; }

        /// <summary>
        /// Used to build a default group name when saving and, in UpdateOwner, to write this
        /// group's ObjectId back onto the owner.
        /// </summary>
        public IDataEntityBase Owner { get; protected set; }

        /// <summary>
        /// Holds stored items (UniqueId not 0) that were removed locally; entries stay until
        /// Refresh, LoadFromDatastoreAsync or the stored-procedure save clears the list.
        /// </summary>
        protected readonly ICollection<IDataProperty> DeletedProperties = new List<IDataProperty>();

        /// <summary>
        /// Loaded by Entity Framework through Collection(...).Load(); the constructor sets it to an
        /// observable list so that changes can be tracked.
        /// </summary>
        public virtual ICollection<DataProperty> InternalProperties { get; set; }

        [NotMapped]
        public IEnumerable<IDataProperty> Properties { get { return this.InternalProperties; } }

        /// <summary>
        /// Name of the owner's property that UpdateOwner sets to this group's ObjectId; it must
        /// name a property of the owner's entity type.
        /// </summary>
        protected string OwnerPropertyName { get; set; } = "PropertiesObjectId";

        /// <summary>
        /// Every other constructor chains here, so every instance starts with the observable list
        /// and its change handler.
        /// </summary>
        protected DataProperties()
        {
            InternalProperties = new ObservableCollectionWithRange<DataProperty>();
            ((ObservableCollectionWithRange<DataProperty>)InternalProperties).CollectionChanged += (sender, args) =>
            {
                // Only Add and Remove actions change subscriptions; other actions, such as a
                // reset, change none but still mark the collection dirty.
                switch (args.Action)
                {
                    case NotifyCollectionChangedAction.Add:
                        foreach (var prop in args.NewItems.OfType<DataProperty>())
                        {
                            prop.PropertyChanged += PropertyChangedEventHandler;
                        }
                        break;
                    case NotifyCollectionChangedAction.Remove:
                        foreach (var prop in args.OldItems.OfType<DataProperty>())
                        {
                            prop.PropertyChanged -= PropertyChangedEventHandler;
                        }
                        break;
                }
                // Any change to the list sets this, including rows added while Entity Framework
                // loads the collection; Refresh clears it again after its own load.
                this.IsCollectionDirty = true;
                this._collectionChanged?.Invoke(this, args);
            };
        }

        protected DataProperties(Guid referenceId) : this()
        {
            // The group's ObjectId is the value that its properties carry as ReferenceObjectId.
            this.ObjectId = referenceId;
        }

        protected DataProperties(Guid referenceId, IDataEntityBase owner) : this()
        {
            this.ObjectId = referenceId;
            Owner = owner;
        }

        protected DataProperties(Guid referenceId, IDataEntityBase owner, string propertyName) : this()
        {
            this.ObjectId = referenceId;
            Owner = owner;
            OwnerPropertyName = propertyName;
        }

        /// <summary>
        /// Checks run in order: read-only, permission, reference and duplicate, each throwing its
        /// own exception type before the list is touched.
        /// </summary>
        public void Add(IDataProperty item)
        {
            item = Guard.ArgumentNotNull(item, nameof(item));
            if (this.IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            if (!this.CanUpdate)
            {
                throw new UnauthorizedAccessException();
            }

            // Determine if this is an attach operation, in which case the reference object ID wound have already been set
            if (item.ReferenceObjectId != Guid.Empty && item.ReferenceObjectId != this.ObjectId)
            {
                // A Guid.Empty reference is accepted, so a property built elsewhere without a
                // reference can be attached.
                throw new InvalidReferenceException("Only items created by this instance can be added! Use the Create() method to create the item.");
            }
            // The duplicate check covers only the in-memory list, not rows that are stored but not
            // yet loaded.
            if (InternalProperties.FirstOrDefault(p => p.ObjectId == item.ObjectId) != null)
            {
                throw new DuplicateEntryException(item.ObjectId);
            }

            // The item must be a DataProperty; any other IDataProperty implementation fails this
            // cast with InvalidCastException.
            this.InternalProperties.Add((DataProperty)item);
            ((DataProperty)item).PropertyChanged += PropertyChangedEventHandler;

            // Is this item in the deleted set?  If so, remove it
            if (DeletedProperties.Contains(item))
            {
                // Re-adding a removed item takes it off the deleted list, so Contains, Find and
                // Count see it again.
                DeletedProperties.Remove(item);
            }

            IsModified = true;
        }

        /// <summary>
        /// Works as an upsert by name: an existing property gets its Value replaced, and otherwise
        /// a new one is created, subscribed and appended.
        /// </summary>
        public IDataProperty Add(string name, object value, bool isBuiltIn = false)
        {
            if (IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            if (!CanUpdate)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
            }

            // Contains(name) may query the database, and the indexer may load the stored row;
            // Find then loads that row into InternalProperties so the new Value is kept.
            if (Contains(name))
            {
                // If the property already exists, update the value
                var existing = Find(this[name].ObjectId);
                // Changing Value on a listed item raises PropertyChanged, and the handler marks
                // the group modified.
                existing.Value = value;
                return existing;
            }

            // Otherwise create a new property
            var newProperty = Create(name, value, false); // Can't be built-in
            if (isBuiltIn)
            {
                // IsBuiltIn is set through reflection, looking up public or non-public instance
                // properties; if the property is not found, the flag stays false. Built-in items
                // are skipped by SaveProperties' delete step.
                var property = typeof(DataProperty).GetProperty("IsBuiltIn", BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance);
                property?.SetValue(newProperty, true);
            }
            ((DataProperty)newProperty).PropertyChanged += PropertyChangedEventHandler;
            InternalProperties.Add((DataProperty)newProperty);
            IsModified = true;
            return newProperty;
        }

        public void Add(IDataEntityBase entity)
        {
            if (!(entity is IDataProperty))
            {
                throw new InvalidCastException();
            }

            Add((IDataProperty)entity);
        }
        
        public DataTable AsDataTable()
        {
            _logger.Debug($"Creating DataTable with 5 columns and {this.InternalProperties?.Count ?? 0} rows");

            var result = new DataTable();
            result.Columns.AddRange(new[]
                                        {
                                            new DataColumn("ObjectId", typeof(Guid)),
                                            new DataColumn("Name", typeof(string)),
                                            new DataColumn("SystemType", typeof(string)),
                                            new DataColumn("ValueType", typeof(short)),
                                            new DataColumn("Value", typeof(string))
                                        });
            // ReSharper disable once HeuristicUnreachableCode
            if (null == this.InternalProperties)
            {
                return result;
            }
            // Only items in memory become rows; removed items are already gone from the list.
            foreach (var property in this.InternalProperties)
            {
                var row = result.NewRow();
                row[0] = property.ObjectId;
                row[1] = property.Name;
                row[2] = property.SystemTypeValue;
                row[3] = property.ValueType;
                row[4] = property.ValueField;
                result.Rows.Add(row);
            }

            return result;
        }

        /// <summary>
        /// Unlike Remove, cleared items are not recorded in DeletedProperties, so a later load in
        /// Find or in an indexer brings stored rows back into the list.
        /// </summary>
        public void Clear()
        {
            this.InternalProperties.Clear();
            IsModified = true;
        }

        /// <summary>
        /// Checks run in order: removed, then in memory, then unsaved group, then database; the
        /// first check that decides the answer returns it.
        /// </summary>
        public bool Contains(Guid objectId)
        {
            if (this.DeletedProperties.Any(p => p.ObjectId == objectId))
            {
                return false;
            }

            var property = this.InternalProperties.FirstOrDefault(p => p.ObjectId == objectId);
            if (property != null)
            {
                return true;
            }

            // Objects that haven't be saved yet can't be found this way
            if (this.UniqueId == 0)
            {
                // UniqueId 0 means the group itself has never been stored, so no stored row can
                // reference it.
                return false;
            }

            using (var context = this.CreateSafeDataContext<TContext>())
            {
                property = context.Set<DataProperty>().FirstOrDefault(p => p.ReferenceObjectId == this.ObjectId && p.ObjectId == objectId);
                return property != null;
            }
        }


        public bool Contains(IDataProperty item)
        {
            Guard.ArgumentNotNull(item, nameof(item));

            return Contains(item.ObjectId);
        }

        /// <summary>
        /// Follows the same order as Contains(Guid), but matches on Name.
        /// </summary>
        public bool Contains(string name)
        {
            // If it's on the removed list, return false
            if (this.DeletedProperties.Any(p => p.Name == name))
            {
                return false;
            }

            // If it's in memory, return true
            var property = this.InternalProperties.FirstOrDefault(p => p.Name == name);
            if (property != null)
            {
                return true;
            }

            // If the current object is unsaved, return false
            if (this.UniqueId == 0)
            {
                return false;
            }

            // Hit the database to see if one with that name exists
            using (var context = this.CreateSafeDataContext<TContext>())
            {
                property = context.Set<DataProperty>().FirstOrDefault(p => p.ReferenceObjectId == this.ObjectId && p.Name == name);

                // Check our list of deleted properties; even if it was found, if it exists in the *deleted* list,
                // its currently in a state of "deleted", so it doesn't count
                return property != null && this.DeletedProperties.All(p => p.ObjectId != property.ObjectId);
            }
        }

        public void CopyTo(IDataProperty[] array, int arrayIndex)
        {
            Guard.ArgumentNotNull(array, nameof(array));

            // Example: an array of length 5 with arrayIndex 2 and 4 items needs 6 slots, so this
            // throws; a negative arrayIndex passes this check and fails later on the assignment.
            if (array.Length < (arrayIndex + this.InternalProperties.Count))
            {
                throw new ArgumentException($"The provided array is too small to hold all entries starting at index {arrayIndex}.");
            }
            try
            {
                // Marking the group read-only blocks Add, Remove, Refresh and the stored-procedure
                // save while the copy runs; the finally block unblocks them even if an assignment
                // throws.
                Interlocked.Exchange(ref this.IsReadOnlyValue, 1);
                foreach (var p in this.InternalProperties)
                {
                    array[arrayIndex++] = p;
                }
            }
            finally
            {
                Interlocked.Exchange(ref this.IsReadOnlyValue, 0);
            }
        }

        public virtual IDataProperty Create(string name)
        {
            // The new property references this group but is not added to it; the caller still has
            // to pass it to Add.
            return new DataProperty(this.ObjectId, name);
        }

        public IDataProperty Create(string name, object value, bool isBuiltIn = false)
        {
            var property = (DataProperty) Create(name);
            property.Value = value;
            property.IsBuiltIn = isBuiltIn;
            return property;
        }

        public IDataProperty Create(string name, object value, PropertyType propertyType, bool isBuiltIn = false)
        {
            var property = Create(name, value, isBuiltIn);
            property.PropertyType = propertyType;
            return property;
        }

        /// <summary>
        /// A convenience method to standardize the creation of PropertyGroup names for derived classes.
        /// </summary>
        public static string CreateNameFor(Type type, Guid objectId, string suffix = "Properties")
        {
            // Example: a type named Order gives "Order.", then the id in upper case without
            // braces, then ".Properties".
            return type.Name + "." + objectId.ToStringWithoutBraces().ToUpperInvariant() + "." + suffix;
        }

        /// <summary>
        /// Clears both lists before the base disposes; clearing InternalProperties raises the list
        /// handler and sets IsCollectionDirty.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (this._isDisposed)
            {
                return;
            }

            if (disposing)
            {
                this.DeletedProperties?.Clear();
                this.InternalProperties?.Clear();
            }

            base.Dispose(disposing);
            this._isDisposed = true;
        }

        public IDataProperty Find(Guid objectId)
        {
            // See if our object has loaded (or added) it already
            var entity = this.InternalProperties.FirstOrDefault(p => p.ObjectId == objectId);

            // An item that is in memory but also on the deleted list falls through to the reload,
            // which drops it again, so Find returns null for it.
            if (entity != null && this.DeletedProperties.All(p => p.ObjectId != objectId))
            {
                return entity;
            }

            // Attach this object if needed, then load against the datastore
            using (var context = CreateSafeDataContext<TContext>())
            {
                // Attaches only when the entity is untracked, so that the collection can be loaded
                // in the new context.
                if (context.Entry(this).State == EntityState.Detached)
                {
                    context.Entry(this).State = EntityState.Unchanged;
                }
                context.Entry(this).Collection(c => c.InternalProperties).Load();
            }
            DropDeletedProperties();

            // Try again; we may have refreshed the record via the context. Returns null instead of
            // throwing, unlike the indexers.
            return this.InternalProperties.FirstOrDefault(p => p.ObjectId == objectId);
        }

        public T Refresh<T>() where T : IDataCollection
        {
            // Not supported here; callers use Refresh(bool) instead.
            throw new NotSupportedException();
        }

        object IDataCollection.Find(Guid objectId)
        {
            return Find(objectId);
        }

        public IEnumerator<IDataProperty> GetEnumerator()
        {
            return this.InternalProperties.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        /// <summary>
        /// Both lists are cleared before the load, so afterwards the collection matches the store
        /// and no earlier removals remain pending.
        /// </summary>
        protected override async Task<T> LoadFromDatastoreAsync<T>(Guid objectId, DbContext context, bool recursive = false)
        {
            var result = await base.LoadFromDatastoreAsync<T>(objectId, context, recursive);

            if (context.Entry(this).State == EntityState.Detached)
            {
                context.Entry(this).State = EntityState.Unchanged;
            }
            this.InternalProperties.Clear();
            this.DeletedProperties.Clear();
            await context.Entry(this).Collection(c => c.InternalProperties).LoadAsync();
            return result;

        }

        public void Refresh(bool enforceRefresh = false)
        {
            if (this.IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            // Don't refresh if we don't have an ID yet
            if (ObjectId == Guid.Empty)
            {
                // A group without an ObjectId has nothing to reload, so the call returns without
                // touching the lists.
                return;
            }

            try
            {
                Interlocked.Exchange(ref this.IsReadOnlyValue, 1);

                // Enforce refresh against datastore
                using (var context = CreateSafeDataContext<TContext>())
                {
                    Refresh(context);
                }
                // Repeats the clear already done inside Refresh(context), after the context has
                // been disposed.
                this.DeletedProperties.Clear();
            }
            finally
            {
                Interlocked.Exchange(ref IsReadOnlyValue, 0);
            }
        }

        protected void Refresh(TContext context)
        {
            // The caller may be unsure if this is a new object or not,
            // so attach it and let the state get figured out.
            context.Entry(this).State = EntityState.Added;
            context.Entry(this).State = EntityState.Unchanged;

            // With the changes above, this should be enough to trigger a refresh...
            context.Entry(this).Reload();

            // However, since the object may not have existed in the first place,
            // check to see if it is Detached, and set it to Unchanged if so
            if (context.Entry(this).State == EntityState.Detached)
            {
                // Reload detaches the entity when no stored row exists, and loading the collection
                // below needs it attached.
                context.Entry(this).State = EntityState.Unchanged;
            }

            // The list of properties also needs to be refreshed manually as we use it later
            this.InternalProperties.Clear();
            // The clear above stops the loaded rows from being appended next to stale copies; the
            // flags are reset afterwards because the load itself marks the collection dirty.
            context.Entry(this).Collection(c => c.InternalProperties).Load();
            this.IsModified = false;
            this.IsCollectionDirty = false;
            this.DeletedProperties.Clear();
        }

        /// <summary>
        /// A null property, which the as-casts in Remove can pass in, fails at the unhook step; the
        /// exception is logged and rethrown.
        /// </summary>
        private bool InternalRemove(DataProperty property)
        {
            if (IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            if (!CanUpdate)
            {
                throw new UnauthorizedAccessException();
            }

            try
            {
                // Unhook the handler
                property.PropertyChanged -= PropertyChangedEventHandler;

                // Try the local collection first
                var propertyToRemove = InternalProperties.FirstOrDefault(p => p.ObjectId == property.ObjectId);
                if (propertyToRemove == null)
                {
                    // If the item wasn't found, this indicates we don't have the object in memory, so we
                    // try and load it from the datastore
                    using (var context = this.CreateSafeDataContext<TContext>())
                    {
                        // Mark our disconnected object as unchanged
                        context.Entry(this).State = EntityState.Unchanged;

                        // Load the collection from the datastore
                        context.Entry(this).Collection(p => p.InternalProperties).Load();
                    }
                    DropDeletedProperties();
                    propertyToRemove = InternalProperties.FirstOrDefault(p => p.ObjectId == property.ObjectId);
                }

                // as the context is now gone, and our model didn't find it, assume we too didn't know this thing
                if (propertyToRemove == null)
                {
                    // Returns true even when the item was found neither in memory nor in the
                    // store.
                    return true;
                }

                InternalProperties.Remove(propertyToRemove);
                IsModified = true;

                // This will only happen when a property is removed after being loaded from the datastore
                if (propertyToRemove.UniqueId != 0)
                {
                    if (DeletedProperties.All(p => p.ObjectId != propertyToRemove.ObjectId))
                    {
                        DeletedProperties.Add((IDataProperty)propertyToRemove);
                    }
                }

                return true;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, Resources.Error_FailedRemovingEntity);
                throw;
            }
        }

        private void DropDeletedProperties()
        {
            // ToList takes a snapshot first, because removing items while the Where query is still
            // enumerating the list would throw; each removal raises the list handler.
            foreach (var p in InternalProperties.Where(p => DeletedProperties.Any(d => d.ObjectId == p.ObjectId)).ToList())
            {
                InternalProperties.Remove(p);
            }
        }

        /// <summary>
        /// Any change to a single item bubbles up as a modified group and a notification for
        /// IsModified.
        /// </summary>
        private void PropertyChangedEventHandler(object sender, PropertyChangedEventArgs args)
        {
            IsModified = true;
            OnPropertyChanged("IsModified");
        }

        /// <summary>
        /// Resolves through the indexer, so a missing item throws EntityNotFoundException rather
        /// than returning false.
        /// </summary>
        public bool Remove(IDataProperty item)
        {
            Guard.ArgumentNotNull(item, nameof(item));

            var p = this[item] as DataProperty;
            return InternalRemove(p);
        }

        public bool Remove(Guid objectId)
        {
            var p = this[objectId] as DataProperty;
            return InternalRemove(p);
        }

        public bool Remove(string name)
        {
            var p = this[name] as DataProperty;
            return InternalRemove(p);
        }

        public T Add<T>(IDataEntityBase entity) where T : IDataCollection
        {
            throw new NotSupportedException();
        }

        public bool Remove(IDataEntityBase entity)
        {
            return Remove(entity.ObjectId);
        }
        
        /// <summary>
        /// Uses its own context with change detection and validation off and opens the connection
        /// itself, so the stored-procedure command created in SaveAsync(context) runs on an open
        /// connection; the connection is closed in a finally block.
        /// </summary>
        public virtual async Task SaveAsync()
        {
            using (var context = CreateSafeDataContext<TContext>())
            {
                context.Configuration.AutoDetectChangesEnabled = false;
                // ReSharper disable once PossibleNullReferenceException
                context.Configuration.ValidateOnSaveEnabled = false;
                await context.Database.Connection.OpenAsync();
                try
                {
                    await SaveAsync(context);
                }
                finally
                {
                    context.Database.Connection.Close();
                }
            }
        }


        async Task IDataCollection.SaveAsync<T>(T context)
        {
            // Rejects contexts that are not a DbContext before the cast below relies on it.
            Guard.ArgumentIsOfType<DbContext>(context);

            if (!this.CanUpdate)
            {
                throw new UnauthorizedAccessException();
            }

            if (this.IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            using (var cmd = ((DbContext)(object)context).Database.Connection.CreateCommand())
            {
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandText = "[org].[spInsertProperties]";
                cmd.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));
                cmd.Parameters.Add(new SqlParameter("@groupObjectId", this.ObjectId));
                // A missing name is filled from CreateNameFor when there is an owner, so an owner
                // of type Order is saved under an Order-prefixed name.
                if (string.IsNullOrEmpty(this.Name))
                {
                    this.Name = this.Owner != null
                                    ? CreateNameFor(this.Owner.GetType(), this.Owner.ObjectId)
                                    : "Anonymous group";
                }
                cmd.Parameters.Add(new SqlParameter("@groupName", this.Name));
                cmd.Parameters.Add(new SqlParameter("@createGroup", true));
                cmd.Parameters.Add(new SqlParameter("@removeExisting", true));
                cmd.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int) { Direction = ParameterDirection.Output});
                cmd.Parameters.Add(new SqlParameter("@dataProperties", AsDataTable()) { SqlDbType = SqlDbType.Structured });

                await SaveAsync(context, cmd);

                // The pending state is cleared only after the awaited save returns; if it throws,
                // the deleted list and the flags stay as they were.
                this.DeletedProperties.Clear();
                this.IsCollectionDirty = false;
                this.IsModified = false;
            }
            
        }
        
        public override void Save<TC>(TC context)
        {
            // Saving is done by derived classes through the abstract Save() or by the SaveAsync
            // paths.
            throw new NotSupportedException(Resources.Error_NotSupportedUseDerived);
        }
        
        protected void UpdateOwner(DbContext context)
        {
            if (this.Owner == null)
            {
                return;
            }

            // Find uses the given context, so the updated owner is tracked there and saved along
            // with it; with no owner or no stored owner, nothing changes.
            var owner = context.Set((Owner.GetType())).Find(Owner.ObjectId);
            if (owner == null)
            {
                return;
            }
            context.Entry(owner).Property(this.OwnerPropertyName).CurrentValue = this.ObjectId;
        }

        /// <summary>
        /// The existing parameter is the stored copy of this group; it is compared with the
        /// in-memory list in three passes: delete, modify, then add.
        /// </summary>
        protected void SaveProperties(DbContext context, DataProperties<TContext> existing)
        {
            // Find properties that exist in the DB but *not* in the current list; they must be deleted
            var toRemove = existing.InternalProperties.Where(p => InternalProperties.All(a => a.ObjectId != p.ObjectId) && !p.IsBuiltIn).ToList();
            foreach (var x in toRemove)
            {
                context.Entry(x).State = EntityState.Deleted;
                x.Dispose();
            }
            toRemove.Clear();

            // Find properties that exist in both places; if any were modified, save the modifications in the DB
            var toModify = existing.InternalProperties.Where(p => InternalProperties.Any(a => a.ObjectId == p.ObjectId && a.UniqueId != 0 && a.IsModified)).ToList();
            foreach (var property in toModify)
            {
                var found = InternalProperties.FirstOrDefault(p => p.ObjectId == property.ObjectId);
                if (found == null)
                {
                    throw new EntityException();
                }

                // Copies the local values onto the instance the context already tracks, so the
                // update goes through that entry instead of attaching a second entity with the
                // same key.
                context.Entry(property).CurrentValues.SetValues(found);
                context.Entry(property).State = EntityState.Modified;
                found.IsModified = false;
                property.Dispose();
            }
            toModify.Clear();

            // Add new properties, if any
            foreach (var p in InternalProperties.Where(p => p.UniqueId == 0))
            {
                // Sets the reference before the item is marked Added, so each new row points at
                // this group.
                p.ReferenceObjectId = this.ObjectId;
                context.Entry(p).State = EntityState.Added;
                p.Dispose();
            }
        }

        public override string ToString()
        {
            // Reading Count here queries the database on each call.
            return $"{GetType().Name}: {this.ObjectId.ToStringWithoutBraces()}|{this.Name}|count={this.Count}";
        }
    }
}
