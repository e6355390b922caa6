/*
 * Keeps an in-memory list of ordered child entities that belong to one parent, identified by
 * ReferenceObjectId, and loads them lazily from an Entity Framework DbContext resolved through an
 * Autofac lifetime scope. The indexers and Contains check Elements first, then query the parent's
 * stored rows and add any match to Elements. Removals move items into a deleted set that
 * enumeration, counting, Contains and Refresh leave out. The internal Save marks entity states in
 * a context the caller supplies. SuppressRefresh turns counting, Contains, Refresh and enumeration
 * into in-memory work only.
 */
namespace braraVio.Desktop.Design.Data.Collections;

using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Data.Entity;
using log4net;
using Autofac;

using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Design.Contracts.ComponentModel;

public abstract class
    ReferencingOrderedCollectionBase<T, TInterface, TReference, TContext>
    : IOrderedDataCollection<T>
    where T : DataEntity, TInterface
    where TInterface : class, IDataEntityBase, IOrderedItem<TReference>
    where TReference : IDataEntityBase
    where TContext : DbContext
{
    private static readonly ILog _logger =
            Common.Diagnostics.LoggerExtensions
                .Logger(typeof(
                    ReferencingOrderedCollectionBase<T, TInterface, TReference,
                        TContext>));

    /// <summary>
    /// Holds 1 while an Add or Remove body runs and 0 otherwise; it is an int so the setter can use
    /// Interlocked.Exchange.
    /// </summary>
    private          int            _readOnly;
    /// <summary>
    /// Items removed from Elements this session; created on first access through DeletedElements.
    /// </summary>
    private          HashSet<TInterface> _deletedElements;
    /// <summary>
    /// Child scope of ComponentFactory.CurrentScope, created on first use and reused for every
    /// context resolution.
    /// </summary>
    private          ILifetimeScope _scope;
    /// <summary>
    /// Set through SuppressRefresh; while true, members that would query the database answer from
    /// Elements alone.
    /// </summary>
    private          bool           _suppressRefresh;
    #region Events

    public event NotifyCollectionChangedEventHandler CollectionChanged
    {
        add { _collectionChanged += value; }
        remove { _collectionChanged -= value; }
    }

    private event NotifyCollectionChangedEventHandler _collectionChanged;

    public event PropertyChangedEventHandler PropertyChanged
    {
        add { _propertyChanged += value; }
        remove { _propertyChanged -= value; }
    }

    private event PropertyChangedEventHandler _propertyChanged;

    protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs
        args)
    {
        if (_collectionChanged != null)
        {
            _collectionChanged(this, args);
        }
    }

    protected virtual void OnPropertyAdded(System.Collections.IList addedItems)
    {
        NotifyCollectionChangedEventArgs eventArgs =
            new NotifyCollectionChangedEventArgs(
                NotifyCollectionChangedAction.Add, addedItems);
        OnCollectionChanged(eventArgs);
    }

    protected virtual void
        OnPropertyRemoved(System.Collections.IList removedItems)
    {
        NotifyCollectionChangedEventArgs eventArgs =
            new NotifyCollectionChangedEventArgs(
                NotifyCollectionChangedAction.Remove, removedItems);
        OnCollectionChanged(eventArgs);
    }

    protected virtual void OnPropertyChanged(
        [CallerMemberName] string propertyName = null)
    {
        OnPropertyChanged(this, new PropertyChangedEventArgs(propertyName));
    }

    /// <summary>
    /// Element handlers attached by the indexers land here, so any element edit marks the
    /// collection dirty and is re-raised with the collection, not the element, as sender.
    /// </summary>
    protected virtual void OnPropertyChanged(object sender,
        PropertyChangedEventArgs args)
    {
        IsDirty = true;
        if (_propertyChanged != null)
        {
            _propertyChanged(this, args);
        }
    }

    #endregion Events

    #region Properties

    /// <summary>
    /// Searches memory, then the parent's stored rows; a row found only in the database is added to
    /// Elements, and a miss in both throws EntityNotFoundException.
    /// </summary>
    public virtual TInterface this[Guid objectId]
    {
        get
        {
            T obj = Elements.FirstOrDefault(p => p.ObjectId == objectId);
            if (obj != null)
            {
                return obj;
            }

            using TContext context = CreateSafeDataContext();
            {
                DbSet<T> set = context.Set<T>();
                obj = set.FirstOrDefault(p =>
                    p.ReferenceObjectId == ReferenceObjectId &&
                    p.ObjectId == objectId);
                if (obj == null)
                {
                    throw new EntityNotFoundException(
                        objectId);
                }

                // Subscribing here lets later edits to the loaded element set IsDirty and reach
                // PropertyChanged subscribers of the collection.
                obj.PropertyChanged += OnPropertyChanged;
                Elements.Add(obj);
                return obj;
            }
        }
    }
    /// <summary>
    /// Looks the element up again by its ObjectId, so the result can be a different instance than
    /// the argument.
    /// </summary>
    public virtual TInterface this[TInterface element]
    {
        get
        {
            return this[
                Guard.ArgumentNotNull(element, "property").ObjectId];
        }
    }

    public virtual TInterface this[string name]
    {
        get
        {
            // The in-memory match ignores case, but the database query below compares with the
            // database's own collation. For example, "Width" finds a loaded "width" in memory, but
            // in the database only if its collation ignores case.
            T obj = Elements.FirstOrDefault(p =>
                p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
            if (obj != null)
            {
                return obj;
            }

            using TContext context = CreateSafeDataContext();
            {
                DbSet<T> set = context.Set<T>();
                obj = set.FirstOrDefault(p =>
                    p.ReferenceObjectId == ReferenceObjectId &&
                    p.Name == name);
                if (obj == null)
                {
                    throw new EntityNotFoundException(
                        name);
                }

                obj.PropertyChanged += OnPropertyChanged;
                Elements.Add(obj);
                return obj;
            }
        }
    }

    /// <summary>
    /// Same memory-then-database lookup keyed by Position; unlike the other indexers it returns the
    /// concrete entity type.
    /// </summary>
    public virtual T this[int position]
    {
        get
        {
            var obj =Elements.FirstOrDefault(p=>p.Position == position);
            if (obj != null)
            {
                return obj;
            }

            using TContext context = CreateSafeDataContext();
            {
                DbSet<T> set = context.Set<T>();
                obj = set.FirstOrDefault(p =>
                    p.ReferenceObjectId == ReferenceObjectId &&
                    p.Position == position);
                if (obj == null)
                {
                    throw new EntityNotFoundException(
                        (object)position);
                }

                obj.PropertyChanged += OnPropertyChanged;
                Elements.Add(obj);
                return obj;
            }
        }
    }

    public HashSet<TInterface> DeletedElements
    {
        get { return _deletedElements ??= []; }
    }

    public int Count
    {
        get
        {
            // Only elements already in memory are counted here, and 0 is returned when Elements is
            // null.
            if (_suppressRefresh)
            {
                return Elements?.Count ?? 0;
            }
            using TContext context = CreateSafeDataContext();
            {
                var set = context.Set<T>();

                // The stored rows not pending deletion, plus unsaved elements (UniqueId 0).
                // Example: 5 stored rows, 2 new elements and 1 removed stored element give 5 +
                // 2 - 1 = 6.
                var deletedIds = DeletedElements.Select(p => p.ObjectId).ToList();
                return set.Count(p => p.ReferenceObjectId == ReferenceObjectId &&
                        !deletedIds.Contains(p.ObjectId))
                    + Elements.Count(p => p.UniqueId == 0);
            }
        }
    }
    public bool IsDirty { get; set; }

    /// <summary>
    /// An element is pending when it has never been stored (UniqueId 0) or carries its IsModified
    /// flag.
    /// </summary>
    public bool HasPendingChanges { get { return Elements.Any(p => p.UniqueId == 0 || p.IsModified); } }

    T IDataCollectionBase<T>.Create(string name)
    {
        throw new NotImplementedException();
    }

    public bool IsReadOnly
    {
        get { return (_readOnly != 0); }
        // Interlocked.Exchange writes the flag atomically.
        protected set { Interlocked.Exchange(ref _readOnly, value ? 1 : 0); }
    }
    public IEnumerable<TInterface> Properties
    {
        // Sorts only what is in memory; it neither queries the database nor filters
        // DeletedElements.
        get { return Elements.OrderBy(o => o.Position); }
    }

    #endregion Properties

    #region Public Methods

    private ILifetimeScope Scope
    {
        get
        {
            return _scope ??=
                ComponentFactory.CurrentScope.BeginLifetimeScope();
        }
    }

    public ICollection<T> Elements { get; set; }

    public Guid ReferenceObjectId { get; set; }

    public void Add(IDataEntityBase entity)
    {
        Add(Guard.ArgumentIsOfType<TInterface>(entity));
    }

    /// <summary>
    /// Requires the item to belong to this parent. Re-adding an element removed earlier takes it
    /// out of DeletedElements, so it is no longer filtered from enumeration, Count or Refresh.
    /// </summary>
    public void Add(TInterface item)
    {
        _logger.Debug("Adding property to collection");
        // Checks the item is the concrete entity type, which the cast to T below relies on.
        item = Guard.ArgumentIsOfType<T>(item);
        if (item.ReferenceObjectId != ReferenceObjectId)
        {
            throw new ArgumentException(
                $"Invalid reference: {item.ObjectId}; expected: {ReferenceObjectId}");
        }
        try
        {
            IsReadOnly = true;

            var i = DeletedElements.FirstOrDefault(p => p.ObjectId == item.ObjectId);
            if (i != null)
            {
                DeletedElements?.Remove(i);
            }
            Elements.Add((T)item);
            OnPropertyAdded(new object[] { item });
        }
        finally
        {
            IsReadOnly = false;
        }
    }

    public void Add(T item)
    {
        throw new NotImplementedException();
    }

    /// <summary>
    /// Raises no event. Save works out deletions by comparing stored rows with Elements, not from
    /// DeletedElements. So Clear followed by Save marks every stored row of the parent as Deleted.
    /// </summary>
    public void Clear()
    {
        Elements.Clear();
        DeletedElements?.Clear();
    }

    public bool Contains(T item)
    {
        throw new NotImplementedException();
    }

    public void CopyTo(T[] array, int arrayIndex)
    {
        throw new NotImplementedException();
    }

    T IReadOnlyDataCollection<T>.this[Guid objectId]
    {
        get { throw new NotImplementedException(); }
    }

    /// <summary>
    /// Checks memory first, then rejects ids pending deletion without querying. A database hit is
    /// added to Elements, but without the change handler the indexers attach.
    /// </summary>
    public bool Contains(Guid objectId)
    {
        if (Elements.Any(p => p.ObjectId == objectId))
        {
            return true;
        }

        if (_suppressRefresh || DeletedElements.Any(p => p.ObjectId == objectId))
        {
            return false;
        }

        using TContext context = CreateSafeDataContext();
        {
            DbSet<T> set = context.Set<T>();
            T obj = set.FirstOrDefault(p =>
                p.ReferenceObjectId == ReferenceObjectId &&
                p.ObjectId == objectId);
            if (obj == null)
            {
                return false;
            }
            Elements.Add(obj);
            return true;
        }
    }
    /// <summary>
    /// The deletion check runs after the query because only the found row reveals the ObjectId to
    /// test against DeletedElements.
    /// </summary>
    public bool Contains(string name)
    {
        if (Elements.Any(p =>
            p.Name.Equals(name, StringComparison.OrdinalIgnoreCase)))
        {
            return true;
        }

        if (_suppressRefresh)
        {
            return false;
        }

        using TContext context = CreateSafeDataContext();
        {
            DbSet<T> set = context.Set<T>();
            T obj = set.FirstOrDefault(p =>
                p.ReferenceObjectId == ReferenceObjectId &&
                p.Name == name);
            if (obj == null || DeletedElements.Any(p => p.ObjectId == obj.ObjectId))
            {
                return false;
            }
            Elements.Add(obj);
            return true;
        }
    }
    /// <summary>
    /// Delegates to the ObjectId overload, so equality here means the same ObjectId, not the same
    /// instance.
    /// </summary>
    public bool Contains(TInterface item)
    {
        item = Guard.ArgumentNotNull(item, nameof(item));
        return Contains(item.ObjectId);
    }

    public void CopyTo(TInterface[] array, int arrayIndex)
    {
        throw new NotImplementedException();
    }
    public TInterface Create(string name)
    {
        throw new NotSupportedException();
    }

    /// <summary>
    /// On a memory miss, Refresh loads all the parent's rows before searching again. A miss after
    /// that returns null, and with suppression on, Refresh does nothing.
    /// </summary>
    public TInterface Find(Guid objectId)
    {
        T obj = Elements.FirstOrDefault(p => p.ObjectId == objectId);
        if (obj != null)
        {
            return obj;
        }

        Refresh();
        return Elements.FirstOrDefault(p => p.ObjectId == objectId);
    }

    IEnumerator<T> IEnumerable<T>.GetEnumerator()
    {
        throw new NotImplementedException();
    }

    /// <summary>
    /// ToList runs the query before the using block disposes the context, so the returned
    /// enumerator does not touch the disposed context. Union, Distinct and Except use the entities'
    /// own equality, while Refresh and Save match by ObjectId.
    /// </summary>
    public IEnumerator<TInterface> GetEnumerator()
    {
        if (_suppressRefresh)
        {
            return Elements.Except(DeletedElements).GetEnumerator();
        }
        using TContext context = CreateSafeDataContext();
        {
            DbSet<T> set = context.Set<T>();
            return set.Where(p => p.ReferenceObjectId == ReferenceObjectId).ToList()
                .Union(Elements).Distinct().Except(DeletedElements).GetEnumerator();
        }
    }

    T IDataCollection<T>.Find(Guid objectId)
    {
        throw new NotImplementedException();
    }

    /// <summary>
    /// Adds stored rows of the parent that are neither in memory nor pending deletion, and leaves
    /// elements already loaded as they are.
    /// </summary>
    public void Refresh(bool enforceRefresh = false)
    {
        if (_suppressRefresh)
        {
            return;
        }
        using TContext context = CreateSafeDataContext();
        {
            DbSet<T> set = context.Set<T>();
            // The parent's rows are loaded and Except against Elements runs in memory; the
            // ObjectId check still prevents duplicates when instances
            // differ.
            foreach (
                T property in
                set.Where(p => p.ReferenceObjectId == ReferenceObjectId)
                    .ToList().Except(Elements))
            {
                // Except above compares instances, so a freshly loaded row with the same ObjectId
                // as a loaded element would still get through without this check.
                if (!Elements.Any(p => p.ObjectId == property.ObjectId) &&
                    !DeletedElements.Any(p => p.ObjectId == property.ObjectId))
                {
                    Elements.Add(property);
                }
            }
        }
    }

    public bool Remove(T item)
    {
        throw new NotImplementedException();
    }

    public bool Remove(IDataEntityBase entity)
    {
        return Remove(Guard.ArgumentIsOfType<TInterface>(entity));
    }

    /// <summary>
    /// Moves the matching element from Elements into DeletedElements. The Remove event is raised in
    /// finally, after IsReadOnly is reset.
    /// </summary>
    public bool Remove(TInterface item)
    {
        item = Guard.ArgumentNotNull(item, nameof(item));
        try
        {
            IsReadOnly = true;
            T o = Elements.FirstOrDefault(p => p.ObjectId == item.ObjectId);
            if (o == null)
            {
                return true;
            }

            bool retVal = Elements.Remove(o);
            DeletedElements.Add(o);
            return retVal;
        }
        finally
        {
            IsReadOnly = false;
            OnPropertyRemoved(new object[] { item });
        }
    }

    /// <summary>
    /// Same as the element overload, but the Remove event carries the Guid rather than an entity.
    /// </summary>
    public bool Remove(Guid objectId)
    {
        try
        {
            IsReadOnly = true;

            T o = Elements.FirstOrDefault(p => p.ObjectId == objectId);
            if (o == null)
            {
                return true;
            }

            bool retVal = Elements.Remove(o);
            DeletedElements.Add(o);
            return retVal;
        }
        finally
        {
            IsReadOnly = false;
            OnPropertyRemoved(new object[] { objectId });
        }
    }

    public void Save()
    {
        throw new NotSupportedException();
    }

    /// <summary>
    /// Stages this collection's state into the caller's context. For example, stored rows A, B, C
    /// and Elements B plus a new D give A and C Deleted, B Modified and D Added. DeletedElements is
    /// not cleared here.
    /// </summary>
    internal void Save(TContext context, bool saveChanges)
    {
        var d = context.Set<T>();
        var set = d
            .Where(p =>
            p.ReferenceObjectId == ReferenceObjectId).AsQueryable();
        if (Elements != null)
        {
            // ObjectIdEqualityComparer matches stored rows to elements by ObjectId, so separate
            // instances of the same row count as present.
            foreach (var deleted in
                set.ToList().Except(Elements, new ObjectIdEqualityComparer()))
            {
                context.Entry(deleted).State = EntityState.Deleted;
            }
            foreach (T property in Elements)
            {
                // Detaches any tracked instance with the same ObjectId first, because Entity
                // Framework does not allow two tracked instances with the same key.
                var attached = context.Set<T>().Local.FirstOrDefault(p => p.ObjectId == property.ObjectId);
                if (attached != null)
                {
                    context.Entry(attached).State = EntityState.Detached;
                }
                // UniqueId 0 marks an element never stored; all others are sent as full updates
                // whether or not they changed.
                context.Entry(property).State = property.UniqueId == 0 ? EntityState.Added : EntityState.Modified;
                // Clears the flag read by HasPendingChanges before the save happens, and even when
                // saveChanges is false.
                property.IsModified = false;
            }
        }
        else if (set.Any())
        {
            // With Elements null, every stored row of the parent is marked Deleted.
            foreach (var s in set)
            {
                context.Entry(s).State = EntityState.Deleted;
            }
        }

        // Passing false lets the caller stage several collections in one context and save once.
        if (saveChanges)
        {
            context.SaveChanges();
        }

    }

    public Task SaveAsync()
    {
        throw new NotSupportedException();
    }

    Task IDataCollection.SaveAsync<TC>(TC context)
    {
        throw new NotSupportedException();
    }

    /// <summary>
    /// Returns the previous setting so a caller can restore it after a block of in-memory work.
    /// </summary>
    public bool SuppressRefresh(bool suppress)
    {
        bool retVal = _suppressRefresh;
        _suppressRefresh = suppress;
        return retVal;
    }
    #endregion Public Methods

    /// <summary>
    /// Elements must not be null here, although the public setter and Save still allow null later.
    /// </summary>
    public ReferencingOrderedCollectionBase(Guid referenceObjectId,
        ICollection<T> elements)
    {
        Elements = Guard.ArgumentNotNull(elements, nameof(elements));
        ReferenceObjectId = referenceObjectId;
    }

    /// <summary>
    /// Instantiate the database context. It is either bound to the object context
    /// of the owning entity or resolved as a new one registered by the type.
    /// </summary>
    protected TContext CreateSafeDataContext()
    {
        _logger.Debug(
            $"OrderedCollectionBase: creating safe data context of type '{typeof(TContext).Name}'");

        var context = this.GetObjectContextFromEntity();
        if (context != null)
        {
            // TypedParameter matches by parameter type, so the resolved context's constructor
            // receives the entity's ObjectContext for its ObjectContext parameter.
            var parameter = new TypedParameter(typeof(System.Data.Entity.Core.Objects.ObjectContext), context);
            var entityParameter = new TypedParameter(typeof(braraVio.Data.Common.Entity.EntityBase), this);

            return Scope.Resolve<TContext>(parameter, entityParameter);
        }
        else
        {
            // Without an object context from the entity, the scope creates a plain context from
            // its registration.
            return Scope.Resolve<TContext>();
        }
    }

    /// <summary>
    /// The non-generic interface shares the memory-then-Refresh lookup of the public Find.
    /// </summary>
    object IDataCollection.Find(Guid objectId)
    {
        return Find(objectId);
    }

    System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
    {
        return GetEnumerator();
    }

    #region Methods

    public int GetItemPosition(T item)
    {
        throw new NotImplementedException();
    }

    public int GetItemPosition(Guid objectId)
    {
        throw new NotImplementedException();
    }

    public int GetItemPosition(string name)
    {
        throw new NotImplementedException();
    }

    public int MoveItem(T item, int targetPosition, bool inserting = false)
    {
        throw new NotImplementedException();
    }

    public int MoveItem(Guid objectId, int targetPosition)
    {
        throw new NotImplementedException();
    }

    public void SetOrder(T[] items)
    {
        throw new NotImplementedException();
    }

    #endregion Methods
}
