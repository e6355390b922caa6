#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Entity;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using Autofac;
using braraVio.Common;
using braraVio.Common.ComponentModel;
using braraVio.Common.Collections;
using braraVio.Common.Configuration;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Contracts.ComponentModel;
using braraVio.Metadata.Contracts.Models.Entities;
using braraVio.Security.Contracts;

#endregion

namespace braraVio.Data.Common.Collections
{
    /// <summary>
    ///     Represents a collection of DataBox entities
    /// </summary>
    /// <typeparam name="T">Entity Type</typeparam>
    /// <typeparam name="TContext">DBContext Type</typeparam>
    [DefaultProperty("CurrentElements")]
    [SuppressMessage("ReSharper", "InconsistentlySynchronizedField")]
    public abstract class EntityCollectionBase<T, TContext> : EntityBase, IDataCollection<T> where T : class, IDataEntityBase where TContext : DbContext
    {
        #region Fields

        /// <summary>   The current element. </summary>
        private ObservableCollectionWithRange<T> _currentElements;

        /// <summary>   Information describing the current user. </summary>
        private IUser _currentUser;

        /// <summary>   List of deleted element. </summary>
        private IList<T> _deletedElements;

        /// <summary>   True if is read only, false if not. </summary>
        private int _isReadOnly;

        /// <summary>   The synchronize object. </summary>
        [NonSerialized]
        private volatile object _syncObject = new object();

        #endregion

        #region Event Handling

        /// <summary>   The collection changed. </summary>
        private event NotifyCollectionChangedEventHandler _collectionChanged;

        /// <summary>   Event raised when the Elements of the DataCollection are changed. </summary>
        public event NotifyCollectionChangedEventHandler CollectionChanged
        {
            add => _collectionChanged += value;
            remove => _collectionChanged -= value;
        }

        /// <summary>   Executes the 'collection changed' action. </summary>
        /// <param name="args"> The ArrayElementChangedEventArgs to process. </param>
        protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs args)
        {
            // While SuppressCollectionChanged is set, changes from CurrentElements are dropped,
            // not queued, so listeners miss them for good.
            if (SuppressCollectionChanged) return;
            _collectionChanged?.Invoke(this, args);
        }

        /// <summary>   Bubble collection changed. </summary>
        /// <param name="sender">   Source of the event. </param>
        /// <param name="args">     The arguments. </param>
        private void BubbleCollectionChanged(object sender, NotifyCollectionChangedEventArgs args)
        {
            OnCollectionChanged(args);
        }

        #endregion

        #region IDataCollection Members

        /// <summary>   Indexer property for retrieving elements based on the sampled item's ID. </summary>
        /// <param name="item"> The item to process. </param>
        /// <returns>   The indexed item. </returns>
        public virtual T this[object item]
        {
            get
            {
                switch (item)
                {
                    case Guid key:
                        return this[key];
                    case T entity:
                        return this[entity];
                    case string name:
                        return this[name];
                }

                // Keys of any other type, including null, yield null rather than throwing.
                return default;
            }
        }

        /// <summary>   Indexer property for retrieving elements based on the sampled item's ID. </summary>
        /// <param name="item"> The item to process. </param>
        /// <returns>   The indexed item. </returns>
        public virtual T this[T item] => this[Guard.ArgumentNotNull(item, nameof(item)).ObjectId];

        /// <summary>   Indexer property for retrieving elements based on the Guid key. </summary>
        /// <param name="objectId"> The objectId to process. </param>
        /// <returns>   The indexed item. </returns>
        public virtual T this[Guid objectId]
        {
            get
            {
                var found = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
                if (found != null)
                {
                    return found;
                }

                using (var context = this.CreateSafeDataContext<TContext>())
                {
                    found = context.Set<T>().FirstOrDefault(p => p.ObjectId == objectId);
                    // A stored row that this collection has removed but not yet saved is treated
                    // as absent, so the indexer throws rather than bringing a pending deletion
                    // back into the current elements.
                    if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                    {
                        throw new EntityNotFoundException(objectId);
                    }

                    // LoadTranslations is looked up by name on the entity type and invoked as a
                    // generic method with the open context, so it runs while the context is still
                    // alive. Types without such a method skip this step because of the null check.
                    MethodInfo method = typeof(T).GetMethod(nameof(IModelEntity.LoadTranslations));
                    method?.MakeGenericMethod(typeof(T)).Invoke(found, new object[] { context });
                    // Adding the loaded entity caches it, so the next lookup for the same ObjectId
                    // is answered from memory. This also raises CollectionChanged unless
                    // suppressed.
                    CurrentElements.Add(found);
                }

                return found;
            }
        }

        /// <summary>   Indexer property for retrieving elements based on the item name. </summary>
        /// <param name="name"> The name to process. </param>
        /// <returns>   The indexed item. </returns>
        public virtual T this[string name] => throw new NotSupportedException();

        /// <summary>   true if a new item can be created by the user. </summary>
        [NotMapped]
        public virtual bool CanCreate => HasCurrentUser;

        /// <summary>   true if an item can be deleted by the user. </summary>
        [NotMapped]
        public virtual bool CanDelete => HasCurrentUser;

        /// <summary>   true if a/the item can be read by the user. </summary>
        [NotMapped]
        public virtual bool CanRead => HasCurrentUser;

        /// <summary>   true if an item can be modified by the user. </summary>
        [NotMapped]
        public virtual bool CanUpdate => HasCurrentUser;

        /// <summary>   Gets the number of elements in the collection. </summary>
        /// <remarks>
        ///     Counts the stored elements plus the unsaved new elements, minus the removed elements.
        /// </remarks>
        public virtual int Count
        {
            get
            {
                using (var context = this.CreateSafeDataContext<TContext>())
                {
                    // The stored row count is taken as is, then unsaved new elements (UniqueId 0)
                    // are added and removed stored elements subtracted. Example: 10 stored rows, 2
                    // new unsaved, 1 removed gives 10 + 2 - 1 = 11. Stored elements already loaded
                    // into CurrentElements are not counted twice, since only UniqueId 0 is added.
                    return context.Set<T>().Count() + CurrentElements.Count(p => p.UniqueId == 0) - DeletedElements.Count;
                }
            }
        }

        /// <summary>   Adds an item to the Array. </summary>
        /// <param name="item"> The item. </param>
        public virtual void Add(T item)
        {
            Guard.ArgumentNotNull(item, nameof(item));
            // Contains also looks in the store, so an item whose ObjectId already exists there is
            // rejected even when it has not been loaded yet.
            if (Contains(item.ObjectId))
            {
                throw new DuplicateEntryException(item.ObjectId);
            }

            // Adding an element back that was removed and not yet saved cancels the pending
            // deletion instead of keeping both records.
            var deleted = DeletedElements.FirstOrDefault(p => p.ObjectId == item.ObjectId);
            if (deleted != null)
            {
                DeletedElements.Remove(deleted);
            }

            // Add object to the local elements
            CurrentElements.Add(item);
        }

        /// <summary>   Adds an item. </summary>
        /// <param name="entity"> The entity to add. </param>
        public void Add(IDataEntityBase entity)
        {
            if (!(entity is T))
            {
                throw new InvalidCastException();
            }

            Add((T) entity);
        }

        /// <summary>   Gets or sets a value indicating whether the collection changed should be suppressed. </summary>
        /// <value> True if suppress collection changed, false if not. </value>
        public bool SuppressCollectionChanged { get; set; }

        /// <summary>   Gets the current tenant. </summary>
        /// <value> The current tenant. </value>
        protected ITenant CurrentTenant => ComponentFactory.GetService<IMetadataContext>().CurrentTenant;

        /// <summary>   Gets the current user. </summary>
        /// <value> The current user. </value>
        protected IUser CurrentUser => _currentUser ?? (_currentUser = ComponentFactory.GetService<ISecurityContext>().CurrentUser);

        /// <summary>   Gets the current elements. </summary>
        /// <value> The current elements. </value>
        protected virtual ObservableCollectionWithRange<T> CurrentElements
        {
            get
            {
                if (_currentElements == null)
                {
                    _currentElements = new ObservableCollectionWithRange<T>();
                    // The collection is created lazily and wired to BubbleCollectionChanged once,
                    // so listeners on this collection see every change to the in-memory elements.
                    _currentElements.CollectionChanged += BubbleCollectionChanged;
                }

                return _currentElements;
            }
        }

        /// <summary>   Gets a value indicating whether this collection has pending changes. </summary>
        /// <value> True if this collection has pending changes, false if not. </value>
        public bool HasPendingChanges => DeletedElements.Any() || CurrentElements.Any(p => p.UniqueId == 0 || p.IsModified);

        /// <summary>   Gets a value indicating whether this object is read only. </summary>
        /// <value> True if this object is read only, false if not. </value>
        public virtual bool IsReadOnly => _isReadOnly != 0;

        /// <summary>   Gets the elements loaded locally. </summary>
        /// <value> The local elements. </value>
        public ICollection<T> LocalElements => CurrentElements;

        /// <summary>   Removes all items from the collection. </summary>
        public virtual void Clear()
        {
            lock (_syncObject)
            {
                // Only in-memory state is cleared; stored rows stay and will be loaded again by
                // the next lookup, Count or enumeration.
                DeletedElements.Clear();
                CurrentElements.Clear();
            }
        }

        /// <summary>   Check whether an element with the specified ID is contained in the collection. </summary>
        /// <param name="objectId"> The element ID to search for. </param>
        /// <returns>   The current setting wether the specified element is contained in this collection. </returns>
        /// <exception cref="EmptyKeyException">    Thrown when an Empty Key error condition occurs. </exception>
        public virtual bool Contains(Guid objectId)
        {
            if (objectId == Guid.Empty)
            {
                throw new EmptyKeyException(typeof(T));
            }

            if (CurrentElements.Any(p => p.ObjectId.Equals(objectId)))
            {
                return true;
            }

            using (var context = this.CreateSafeDataContext<TContext>())
            {
                // Find on the set checks the context's tracked entities before querying, and the
                // key passed is the ObjectId, so this relies on ObjectId being the entity key.
                var found = context.Set<T>().Find(objectId);
                if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                {
                    return false;
                }

                // A stored entity found here is pulled into the current elements as a side effect,
                // so Contains can raise CollectionChanged and change what Remove later finds.
                CurrentElements.Add(found);
                return true;
            }
        }

        /// <summary>   The function returns true if there exists an item with same name in the collection. </summary>
        /// <param name="name"> The sampled element name. </param>
        /// <returns>   The current setting wether the specified element is contained in this collection. </returns>
        [SuppressMessage("ReSharper", "InconsistentlySynchronizedField")]
        public virtual bool Contains(string name)
        {
            throw new NotSupportedException();
        }

        /// <summary>   The function returns true if the element can be found in the collection. </summary>
        /// <param name="item"> The item to remove. </param>
        /// <returns>   The current setting wether the specified element is contained in this collection. </returns>
        public virtual bool Contains(T item)
        {
            Guard.ArgumentNotNull(item, nameof(item));
            return Contains(item.ObjectId);
        }

        /// <summary>
        ///     The function copies an entire collection to the specified array at the specified. The
        ///     Count of the array is greater than or equal to Count plus arrayIndex.
        /// </summary>
        /// <exception cref="ArgumentNullException">    Thrown when one or more required arguments are null. </exception>
        /// <exception cref="ArgumentOutOfRangeException">  Thrown when one or more arguments are
        ///                                                    outside the required range. </exception>
        /// <exception cref="IndexOutOfRangeException"> Thrown when an IndexOutOfRange error condition occurs. </exception>
        /// <param name="array">        The one-dimensional target array that receives items copied from the
        ///                             collection. </param>
        /// <param name="arrayIndex">   Zero-based index in array at which copying begins. </param>
        public virtual void CopyTo(T[] array, int arrayIndex)
        {
            Guard.ArgumentNotNull(array, nameof(array));
            // The upper bound of the range check is array length plus Count, and Count queries the
            // store, so this check opens a data context of its own.
            Guard.ArgumentIsInRange(arrayIndex, 0, array.Length + Count);
            // Count already subtracts removed elements, so subtracting DeletedElements.Count again
            // makes this check looser than the number of items the enumerator yields.
            if (arrayIndex + Count - DeletedElements.Count - 1 > array.Length)
            {
                throw new IndexOutOfRangeException();
            }

            using (var enumerator = GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    array[arrayIndex++] = enumerator.Current;
                }
            }
        }

        /// <summary>   Creates an entity. </summary>
        /// <param name="name"> The name. </param>
        /// <returns>   The new entity. </returns>
        public virtual T Create(string name)
        {
            return Scope.Resolve<T>(new TypedParameter(typeof(string), name));
        }

        /// <summary>   Searches for the first item. </summary>
        /// <param name="objectId"> The element ID to search for. </param>
        /// <returns>   The found item. </returns>
        public virtual T Find(Guid objectId)
        {
            var found = CurrentElements.FirstOrDefault(p => p.ObjectId == objectId);
            if (found != null)
            {
                return found;
            }

            using (var context = this.CreateSafeDataContext<TContext>())
            {
                found = context.Set<T>().Find(objectId);
                if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
                {
                    return default;
                }

                CurrentElements.Add(found);
                return found;
            }
        }

        object IDataCollection.Find(Guid objectId)
        {
            return Find(objectId);
        }

        /// <summary>   Gets the list of deleted elements. </summary>
        /// <value> The deleted elements. </value>
        protected virtual IList<T> DeletedElements => _deletedElements ?? (_deletedElements = new List<T>());

        /// <summary>   Returns an enumerator over the stored and unsaved new elements, without the removed ones. </summary>
        /// <returns>   The enumerator to an enumeration of items. </returns>
        [SuppressMessage("ReSharper", "RedundantCheckBeforeAssignment")]
        public virtual IEnumerator<T> GetEnumerator()
        {
            using (var context = this.CreateSafeDataContext<TContext>())
            {
                // The whole set is materialised with ToList before the context is disposed, so the
                // returned enumerator does not depend on the closed context. Union and Except
                // match by ObjectId, so a new element sharing an ObjectId with a stored row
                // appears once, and removed elements are dropped even when they are separate
                // instances.
                return context.Set<T>().ToList().Union<T>(CurrentElements.Where(p => p.UniqueId == 0), new ObjectIdEqualityComparer())
                    .Except<T>(DeletedElements, new ObjectIdEqualityComparer()).GetEnumerator();
            }
        }

        /// <summary>   Refreshes this collection by comparing to the back end store for new items. </summary>
        /// <exception cref="UnauthorizedAccessException">  Thrown when the requested operation is
        ///                                                 unauthorized. </exception>
        /// <exception cref="ReadOnlyException">    Thrown when a Read Only error condition occurs. </exception>
        public virtual void Refresh(bool enforceRefresh = false)
        {
            if (!CanRead)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);
            }

            if (IsReadOnly)
            {
                throw new ReadOnlyException();
            }

            if (enforceRefresh)
            {
                // A forced refresh drops every unsaved addition, change and pending deletion
                // before reloading all stored rows.
                CurrentElements.Clear();
                DeletedElements.Clear();
                using (var context = this.CreateSafeDataContext<TContext>())
                {
                    CurrentElements.AddRange(context.Set(typeof(T)).Cast<T>());
                }
            }
            else // don't remove unsaved changes
            {
                using (var context = this.CreateSafeDataContext<TContext>())
                {
                    // A normal refresh adds only stored rows that are neither already loaded nor
                    // pending deletion, matched by ObjectId, so local edits and removals are kept.
                    var stillActiveObjects = context.Set(typeof(T)).Cast<T>().ToList().Except<T>(CurrentElements, new ObjectIdEqualityComparer()).Except<T>(DeletedElements, new ObjectIdEqualityComparer());
                    CurrentElements.AddRange(stillActiveObjects);
                }

            }
        }

        /// <summary>   Removes item. </summary>
        /// <param name="item"> The item to remove. </param>
        /// <returns>   true if successfull. </returns>
        public virtual bool Remove(T item)
        {
            if (item == null)
            {
                return false;
            }

            var found = CurrentElements.FirstOrDefault(p => p.ObjectId == item.ObjectId);
            if (found == null)
            {
                return false;
            }

            var result = CurrentElements.Remove(found);
            // Only elements already stored (UniqueId not 0) are queued for deletion; an unsaved
            // new element is simply dropped from memory.
            if (item.UniqueId != 0)
            {
                DeletedElements.Add(found);
            }

            return result;
        }

        /// <summary>   Removes element with the specified ID. </summary>
        /// <param name="objectId"> The element to remove. </param>
        /// <returns>   true if successfull. </returns>
        public virtual bool Remove(Guid objectId)
        {
            return Remove(objectId, p => p.ObjectId == objectId);
        }

        /// <summary>   Removes item name from the list. </summary>
        /// <param name="objectId"> The element ID. </param>
        /// <param name="expression">   The expression. </param>
        /// <returns>   true if successful. </returns>
        protected virtual bool Remove(Guid objectId, Expression<Func<T, bool>> expression)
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
                // The collection is marked read only for the duration of the removal so that a
                // nested Remove or Save on the same instance throws; the finally block always
                // clears the flag, even when Contains or the query throws.
                SetReadOnly(this, true);

                // Contains returning false means there is nothing to remove, and this is reported
                // as success rather than failure.
                if (!Contains(objectId))
                {
                    return true;
                }

                var found = CurrentElements.AsQueryable().FirstOrDefault(expression);
                if (found == null)
                {
                    return true;
                }

                // The element goes to DeletedElements only when it was actually removed and is
                // already stored, so a removal is never queued twice for an unsaved element.
                var result = CurrentElements.Remove(found);
                if (result && found.UniqueId != 0)
                {
                    DeletedElements.Add(found);
                }

                return result;
            }
            finally
            {
                SetReadOnly(this, false);
            }
        }

        /// <summary>   Removes item from the list. </summary>
        /// <param name="name">         The name. </param>
        /// <param name="expression">   The expression. </param>
        /// <returns>   true if successful. </returns>
        protected virtual bool Remove(string name, Expression<Func<T, bool>> expression)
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
                SetReadOnly(this, true);

                // Contains(string) throws NotSupportedException in this class, so this overload
                // only works in derived classes that override it.
                if (!Contains(name))
                {
                    return true;
                }

                var found = CurrentElements.AsQueryable().FirstOrDefault(expression);
                if (found == null)
                {
                    return true;
                }

                var result = CurrentElements.Remove(found);
                if (result && found.UniqueId != 0)
                {
                    DeletedElements.Add(found);
                }

                return result;
            }
            finally
            {
                SetReadOnly(this, false);
            }
        }

        /// <summary>   The Remove( String name ) member allows removal of elements from the collection ByString. </summary>
        /// <exception cref="NotSupportedException">    Thrown when a Not Supported error condition occurs. </exception>
        /// <param name="name"> The item to remove. </param>
        /// <returns>   true if successfull. </returns>
        public virtual bool Remove(string name)
        {
            throw new NotSupportedException();
        }

        /// <summary>   The Remove( T entity ) member allows removal of elements from the collection ByValue. </summary>
        /// <param name="entity"> The element to remove. </param>
        /// <returns>   true if successful. </returns>
        public bool Remove(IDataEntityBase entity)
        {
            return Remove(entity.ObjectId);
        }

        /// <summary>   Saves this item. </summary>
        /// <exception cref="InvalidOperationException">    Thrown when the requested operation is
        ///                                                 invalid. </exception>
        /// <exception cref="UnauthorizedAccessException">  Thrown when the requested operation is
        ///                                                 unauthorized. </exception>
        /// <exception cref="Exception">                    Thrown when an exception error condition
        ///                                                 occurs. </exception>
        public virtual void Save()
        {
            if (IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            using (var context = this.CreateSafeDataContext<TContext>())
            {
                try
                {
                    // The read only flag is set before any work so that concurrent Remove or Save
                    // calls on this collection throw while the changes are written; finally always
                    // resets it.
                    SetReadOnly(this, true);
                    Save(context);
                    // Save(context) only stages changes in the context; nothing reaches the
                    // database until SaveChanges here, so all deletions and updates are written in
                    // one go.
                    context.SaveChanges();
                }
                catch (Exception x)
                {
                    Logger.Error(x, Resources.Error_FailedSavingEntity);
                    throw;
                }
                finally
                {
                    SetReadOnly(this, false);
                }
            }
        }

        /// <summary>   Saves this item. </summary>
        /// <exception cref="UnauthorizedAccessException">  Thrown when the requested operation is
        ///                                                 unauthorized. </exception>
        /// <exception cref="Exception">                    Thrown when an exception error condition
        ///                                                 occurs. </exception>
        public virtual void Save(TContext context)
        {
            if (!CanUpdate)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
            }

            try
            {
                if (DeletedElements.Any())
                {
                    // The delete permission is checked only when deletions are pending, so a user
                    // without it can still save additions and changes.
                    if (!CanDelete)
                    {
                        throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);
                    }

                    foreach (var element in DeletedElements)
                    {
                        // An entity type with a non-public RemoveMember method performs its own
                        // removal with the context; otherwise the generic path below is used.
                        var method = typeof(T).GetMethod("RemoveMember", BindingFlags.Instance | BindingFlags.NonPublic);
                        if (method != null)
                        {
                            method.Invoke(element, new object[] { context });
                        }
                        else
                        {
                            // A removed element usually comes from a different, already disposed
                            // context, so it must be attached before Remove can mark it deleted.
                            // Attaching is skipped when an instance with the same ObjectId is
                            // already tracked, which would otherwise throw.
                            var found = context.Set<T>().Local.FirstOrDefault(p => p.ObjectId == element.ObjectId);
                            if (found == null)
                            {
                                context.Set<T>().Attach(element);
                                found = element;
                            }
                            context.Set<T>().Remove(found);
                        }
                    }
                }

                // Only elements deriving from DataEntity are saved, and only when they are new
                // (UniqueId 0) or modified.
                foreach (var element in CurrentElements.OfType<DataEntity>().Where(p => p.IsModified || p.UniqueId == 0))
                {
                    element.Save(context);
                }

                // Pending deletions are cleared once they are staged, before SaveChanges runs in
                // Save(). If SaveChanges then fails, these deletions are lost from memory.
                DeletedElements.Clear();

                // IsModified is looked up by reflection on the runtime type and reset only when a
                // derived class declares it.
                var property = GetType().GetProperty("IsModified");
                property?.SetValue(this, false);
            }
            catch (Exception x)
            {
                Logger.Error(x, Resources.Error_FailedSavingEntity);
                throw;
            }
        }

        /// <summary>   Saves this item. </summary>
        /// <exception cref="InvalidOperationException">    Thrown when the requested operation is
        ///                                                 invalid. </exception>
        /// <exception cref="Exception">                    Thrown when an exception error condition
        ///                                                 occurs. </exception>
        /// <returns>   An asynchronous result. </returns>
        public virtual async Task SaveAsync()
        {
            if (IsReadOnly)
            {
                throw new InvalidOperationException(Resources.Error_CollectionCurrentlyReadOnly);
            }

            // Save runs on a thread pool thread and opens its own context there; the read only
            // check above runs again inside Save.
            await Task.Run(() => { Save(); });
        }

        /// <summary>   Gets the save async. </summary>
        /// <typeparam name="T0">   Generic type parameter. </typeparam>
        /// <param name="context">  The context. </param>
        /// <returns>   The save async. </returns>
        public virtual Task SaveAsync<T0>(T0 context)
        {
            throw new NotSupportedException();
        }

        /// <summary>   Sets the read only. </summary>
        /// <param name="collection">   The collection to act on. </param>
        /// <param name="value">        True to value. </param>
        protected static void SetReadOnly(EntityCollectionBase<T, TContext> collection, bool value)
        {
            // Locking on the collection instance serialises the flag changes, and
            // Interlocked.Exchange makes the new value visible to other threads without a further
            // lock.
            lock (collection)
            {
                Interlocked.Exchange(ref collection._isReadOnly, value ? 1 : 0);
            }
        }

        /// <summary>   Creates a data context of this collection's context type. </summary>
        protected TContext CreateSafeDataContext() => CreateSafeDataContext<TContext>();

        /// <summary>   Sets the read only flag of this collection. </summary>
        /// <param name="value">        True to value. </param>
        protected void SetReadOnly(bool value) => SetReadOnly(this, value);

        #region IEnumerable Members

        /// <summary>   Returns an enumerator that iterates through a collection. </summary>
        /// <returns>
        ///     An <see cref="IEnumerator" /> object that can be
        ///     used to iterate through the collection.
        /// </returns>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

        #region Logging

        /// <summary>   Gets the logger. </summary>
        /// <value> The logger. </value>
        protected abstract log4net.ILog Logger { get; }

        #endregion

        #endregion
    }
}
