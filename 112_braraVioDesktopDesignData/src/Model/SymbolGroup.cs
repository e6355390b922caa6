using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Entity;
using System.Linq;
using System.Threading;
using System.Xml.Serialization;
using Autofac;
using log4net;
using Newtonsoft.Json;
using braraVio.Common;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using static braraVio.Common.Diagnostics.Guard;

namespace braraVio.Desktop.Design.Data.Model
{
    [Table("LayoutSymbolGroups")]
    public partial class SymbolGroup : EntityWithProperties, ISymbolGroup        
    {
        private readonly object _syncLock = new object();
        private HashSet<SymbolGroupMap> _deletedItems;
        private HashSet<SymbolGroupMap> _groupMap;
        private static readonly ILog _logger = typeof(SymbolGroup).Logger();

        private bool _ignoreBackstore;
        private ICollection<DataProperty> _propertyElements;
        private int _readOnly;

        #region Observer Pattern
        private event NotifyCollectionChangedEventHandler _collectionChanged;

        /// <summary>
        ///     Use this event to detect when a item is added to or
        ///     removed from this container make sure you call Refresh() first if needed
        /// </summary>
		public event NotifyCollectionChangedEventHandler CollectionChanged
        {
            add => _collectionChanged += value;
            remove => _collectionChanged -= value;
        }

        /// <summary>
        /// Only Add and Remove raise the event. Any other action only marks the group as modified.
        /// </summary>
        protected void OnCollectionChanged(NotifyCollectionChangedAction action, ISymbol item)
        {
            IsModified = true; // always save the changes

            if (_collectionChanged != null)
                switch (action)
                {
                    case NotifyCollectionChangedAction.Add:
                        _collectionChanged(this,
                            new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, item));
                        break;
                    case NotifyCollectionChangedAction.Remove:
                        _collectionChanged(this,
                            new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, item));
                        break;
                }
        }

        protected void OnCollectionCleared()
        {
            IsModified = true; // always save the changes

            if (_collectionChanged != null)
                _collectionChanged(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
        }

        /// <summary>
        /// The arguments are passed as new items first, then old items, matching the Replace
        /// constructor.
        /// </summary>
        protected void OnCollectionRefreshed(object[] oldItems, object[] newItems)
        {
            IsModified = true; // always save the changes

            var eventInfo = new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, newItems,
                oldItems);

            _collectionChanged?.Invoke(this, eventInfo);
        }

        protected void OnCollectionMoved(ISymbol item, int oldIndex, int newIndex)
        {
            IsModified = true; // always save the changes

            // The event arguments take the new index before the old one.
            if (_collectionChanged != null)
                _collectionChanged(this,
                    new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Move, item, newIndex, oldIndex));
        }
        #endregion

        #region Implementation of ISymbolGroup

        [NotMapped]
        public ISymbol this[Guid objectId]
        {
            get
            {
                // Throws EntityNotFoundException for an unknown id instead of returning null.
                if (!Contains(objectId))
                    throw new EntityNotFoundException(objectId);
                
                return GroupMap.FirstOrDefault(p => p.SymbolObjectId == objectId)?.SymbolElement;                
            }
        }
        /// <summary>
        /// Matches names case-insensitively and returns null when no group has that name. Refresh
        /// runs while the context is still open.
        /// </summary>
        public static ISymbolGroup FindGroupByName(string name)
        {            
            using (var db = ComponentFactory.CurrentScope.Resolve<DesignDataContext>())
            {
                var loweredName = name?.ToLowerInvariant();
                var entry = db.Set<SymbolGroup>().Include(i => i.GroupMap).FirstOrDefault(p => p.Name.ToLower() == loweredName);
                entry?.Refresh(true);
                return entry;
            }
        }

        [NotMapped]
        public ISymbol this[string name]
        {
            get
            {
                // Throws EntityNotFoundException for an unknown name instead of returning null.
                if (!Contains(name))
                    throw new EntityNotFoundException(name);
                
                return GroupMap.FirstOrDefault(p => p.SymbolElement.Name.Equals(name, StringComparison.OrdinalIgnoreCase))
                    ?.SymbolElement;                
            }
        }


        /// <summary>
        ///     Adds an item to the group at the end
        /// </summary>
        /// <param name="item">Adds an item at the end of the group collection</param>
        public void Add(ISymbol item)
        {
            // -1 asks for the item to be placed at the end.
            Add(item, -1);
        }

        [NotMapped] public int Count
        {
            get
            {
                // With the backstore ignored, only the local entries are counted. Deleted entries
                // are not subtracted in this mode.
                if (_ignoreBackstore)
                    return _groupMap?.Count ?? 0;

                // The count is the rows stored for this group, plus local entries not yet saved
                // (UniqueId 0), minus entries marked as deleted. For example, 5 stored, 2 new and
                // 1 deleted gives 6.
                int backstoreCount;
                using (var db = CreateSafeDataContext<DesignDataContext>())
                {
                    backstoreCount = db.Set<SymbolGroupMap>().Count(p => p.GroupObjectId == ObjectId);
                }

                lock (_syncLock)
                {
                    return backstoreCount + (_groupMap?.Count(p => p.UniqueId == 0) ?? 0) - (_deletedItems?.Count ?? 0);
                }
            }
        }

        [NotMapped] public bool HasPendingChanges => IsModified;

        public virtual ICollection<SymbolGroupMap> GroupMap =>
            // create a default instance
            _groupMap ?? (_groupMap = new HashSet<SymbolGroupMap>());

        [NotMapped] public bool IsReadOnly => _readOnly != 0;

        [NotMapped] protected override ILog Logger => _logger;

        public virtual ICollection<DataProperty> PropertyElements =>
            // create a default instance
            _propertyElements ?? (_propertyElements = new HashSet<DataProperty>());

        /// <summary>
        /// This is the ordered view. The position value decides the order, not the order of
        /// insertion.
        /// </summary>
        [NotMapped]
        public IEnumerable<ISymbol> Symbols =>
            from o in GroupMap.OrderBy(o => o.Position)
            select o.Symbol;

        [NotMapped] protected override ILifetimeScope Scope => MetadataInstance.Scope;


        public void Add(IDataEntityBase entity)
        {
            Add((ISymbol)entity.ArgumentIsOfType<Symbol>());
        }

        /// <summary>
        ///     Determines whether this group contains the item.
        /// </summary>
        /// <param name="item">Item to locate.</param>
        /// <returns>True if item is a member of this collection.</returns>
        public bool Contains(ISymbol item)
        {
            return Contains(item.ArgumentNotNull(nameof(item)).ObjectId);
        }

        /// <summary>
        /// Requires room from arrayIndex for every local entry. For example, with 3 entries and an
        /// array of length 5, arrayIndex may range from 0 to 2.
        /// </summary>
        public void CopyTo(ISymbol[] array, int arrayIndex)
        {
            array = array.ArgumentNotNull(nameof(array));
            arrayIndex.ArgumentIsInRange(0, array.Length - GroupMap.Count + 1);
            GroupMap.Count.ArgumentIsInRange(0, array.Length);

            // Refreshes from the store before copying unless the backstore is ignored.
            if (!_ignoreBackstore)
                Refresh(false);

            foreach (var item in GroupMap)
                array[arrayIndex++] = item.SymbolElement;
        }

        /// <summary>
        ///     Factory for the data context, use IoC for the lookups
        /// </summary>
        /// <typeparam name="TContext">Type of the context</typeparam>
        /// <returns>Instance of data context</returns>
        protected override TContext CreateDataContext<TContext>()
        {            
            return Scope.Resolve<TContext>();
        }

        /// <summary>
        ///     Find the item in the collection
        /// </summary>
        /// <param name="objectId">Item to locate.</param>
        /// <returns>The item, or null if it is not a member of this collection.</returns>
        public ISymbol Find(Guid objectId)
        {
            // With the backstore ignored, only local entries are searched and deleted marks are
            // not checked.
            if (_ignoreBackstore)                    
                return _groupMap?.FirstOrDefault(p => p.SymbolObjectId == objectId)?.SymbolElement;
                
            var local = default(ISymbol);
            using (var db = CreateSafeDataContext<DesignDataContext>())
            {
                local = db.Set<SymbolGroupMap>()
                        .FirstOrDefault(p => p.GroupObjectId == ObjectId && p.SymbolObjectId == objectId)?.SymbolElement;
            }

            // A stored row is returned only when it is not marked as deleted. Otherwise the search
            // falls back to the local entries, which may hold items that have not been saved yet.
            lock (_syncLock)
            {
                if (local is object && !(_deletedItems?.Any(p => p.SymbolObjectId == objectId) ?? false))
                    return local;

                // this would happen in a scenario where a record is removed and there 
                // are no local items - the item we are looking for could be in the local
                // instance and not on the backstore in that case, meaning we need to search here
                // first
                return _groupMap?.FirstOrDefault(p => p.SymbolObjectId == objectId)?.SymbolElement;
            }                        
        }

        /// <summary>
        /// Results are not ordered by Position. Use Symbols when order matters.
        /// </summary>
        public IEnumerator<ISymbol> GetEnumerator()
        {
            // Local mode yields the local entries minus any marked as deleted.
            if (_ignoreBackstore)
            {
                if (_deletedItems == null)
                    return (from s in GroupMap
                            select s.SymbolElement).GetEnumerator();
                return  (from s in GroupMap.Except(_deletedItems)select s.SymbolElement).GetEnumerator();                
            }

            IEnumerable<SymbolGroupMap> backstore;
            using (var db = CreateSafeDataContext<DesignDataContext>())
            {
                backstore = (from p in db.Set<SymbolGroupMap>()
                    where p.GroupObjectId == ObjectId
                    select p).ToList();
            }

            // Stored and local entries are merged into one sequence, duplicates are removed, and
            // entries marked as deleted are excluded.
            var entries = backstore
                .Union(GroupMap)
                .Distinct()
                .Except(_deletedItems ?? Enumerable.Empty<SymbolGroupMap>());
            return (from s in entries
                select s.SymbolElement).GetEnumerator();
        }

        /// <summary>
        ///     Gets the group element position
        /// </summary>
        /// <param name="item">Symbol instance to locate</param>
        /// <returns>Position in the set</returns>
        public int GetItemPosition(ISymbol item)
        {
            item = item.ArgumentNotNull(nameof(item));
            return GetItemPosition(item.ObjectId);
        }

        /// <summary>
        ///     Force the group to ignore items on the database.
        /// </summary>
        /// <param name="suppress">True to force it to ignore items on the backstore</param>
        /// <returns>Previous state</returns>
        public bool IgnoreBackstore(bool suppress)
        {
            var state = _ignoreBackstore;
            _ignoreBackstore = suppress;
            return state;
        }

        /// <summary>
        ///     Moves an element int a new position. All other elements with positions AFTER this
        ///     entry will be shifted up. The new position must be less than the total number of elements
        /// </summary>
        /// <param name="item">The item being moved</param>
        /// <param name="targetPosition">The new position of the group element</param>        
        public int MoveItem(ISymbol item, int targetPosition, bool inserting = false)
        {
            return MoveItem(item.ArgumentNotNull(nameof(item)).ObjectId, targetPosition);
        }

        /// <summary>
        ///     Moves an element int a new position. All other elements with positions AFTER this
        ///     entry will be shifted up. The new position must be less than the total number of elements
        /// </summary>
        /// <param name="objectId">The id of the item being moved</param>
        /// <param name="targetPosition">The new position of the group element</param>        
        public int MoveItem(Guid objectId, int targetPosition)
        {
            // Reloads the stored map entries and each symbol's image before the move, so positions
            // are taken from the data store and not from stale local values.
            using (var db = CreateSafeDataContext<DesignDataContext>())
            {
                // because we need to force the symbol object to determine its 
                // parent and other internal properties we might as well 
                // load the data from the store and let the EF framework
                // to the correct thing
                db.Entry(this).State = EntityState.Unchanged;
                db.Entry(this).Collection(c => c.GroupMap).Load();
                foreach (var members in GroupMap)
                    db.Entry(members.SymbolElement).Reference(c => c.ImageElement).Load();
            }

            var groupMap = GroupMap.FirstOrDefault(p => p.SymbolObjectId == objectId);
            if (groupMap == null)
                throw new EntityNotFoundException(objectId);

            var position = groupMap.Position;

            // set the position to an unused position, then start shifting everything else around
            groupMap.Position = int.MinValue;
            ShiftItems(position, targetPosition);

            groupMap.Position = targetPosition;

            IsModified = true;
            OnCollectionMoved(groupMap.SymbolElement, position, targetPosition);
            OnPropertyChanged(nameof(Symbols));

            return groupMap.Position;            
        }

        /// <summary>
        ///     Removes a member (by reference) from this group. Does not erase or remove the member
        /// </summary>
        /// <param name="item">Member to remove from this group</param>
        /// <returns>True if the member removed</returns>
        public bool Remove(ISymbol item)
        {            
            return Remove(item.ArgumentNotNull(nameof(item)).ObjectId);
        }

        /// <summary>
        ///     Removes a member (by reference) from this group. Does not erase or remove the member
        /// </summary>
        /// <param name="entity">Member to remove from this group</param>
        /// <returns>True if the member removed</returns>
        public bool Remove(IDataEntityBase entity)
        {
            entity.ArgumentNotNull(nameof(entity));
            return Remove(entity.ArgumentIsOfType<ISymbol>());
        }

        /// <summary>
        ///     Saves pending changes to the data context
        /// </summary>
        public void Save()
        {
            Save<DesignDataContext>();
        }

        /// <summary>
        ///     Saves any changed instance to the data store.
        /// </summary>
        /// <typeparam name="TContext"></typeparam>
        /// <param name="context"></param>
        public override void Save<TContext>(TContext context)
        {
            foreach (var item in GroupMap)
                item.SymbolElement.Save(context);

            base.Save(context);

            foreach (var item in GroupMap)
                if (item.UniqueId == 0)
                {
                    context.Entry(item).State = EntityState.Added;
                }
                else
                {
                    context.Entry(item).State = EntityState.Modified;

                    context.Entry(item.SymbolElement).State = EntityState.Modified;
                    context.Entry(item.SymbolElement.ImageElement).State = EntityState.Modified;
                }

            // Cleared only after all states are set. If anything above throws, the group still
            // reports pending changes.
            IsModified = false;
        }

        /// <summary>
        /// Sets the order of elements in a group. The array of elements must match the number of 
        /// entries in this collection. The values in the Position property will be set to the position
        /// this ordered in.  Note: changing order using this method is expensive - see the MoveItem() 
        /// </summary>
        /// <param name="items">List of symbols to set the order for</param>        
        public void SetOrder(ISymbol[] items)
        {
            // Only the local entries are compared. Each passed symbol must be present locally or
            // EntityNotFoundException is thrown before Clear() runs.
            if (GroupMap.Count != items.Length)
                throw new InvalidOperationException("Number of local items does not match the number of items passed in");

            var pos = 0;
            // The entries are collected by their new index before Clear(), so that they can be
            // added back afterwards with positions 0 to n-1 in the order given.
            var lookup = new Dictionary<int, SymbolGroupMap>();
            try
            {
                // Read-only for the whole reordering. The finally block resets it even when a
                // lookup throws.
                SetReadonly(true);
                foreach (var item in items)
                {
                    var entry = _groupMap.FirstOrDefault(p => p.SymbolObjectId == item.ObjectId);
                    
                    if (entry == null)
                        throw new EntityNotFoundException(item.ObjectId);

                    // The key is the running index, so positions come out contiguous from 0
                    // whatever the entries held before.
                    lookup.Add(pos++, entry);
                }

                Clear();

                for (var idx = 0; idx < pos; idx++)
                {
                    var s = lookup[idx];
                    s.Position = idx;
                    _groupMap.Add(s);
                }

                // mark the entire group as modified and dispatch an event
                IsModified = true;
                OnPropertyChanged(nameof(Symbols));
            }
            finally
            {
                SetReadonly(false);
            }
        }

        public override string ToString()
        {
            return $"SymbolGroup: {ObjectId} [{Name}] symbols={_groupMap?.Count ?? 0}";
        }
        #endregion

        public SymbolGroup()
        {
        }

        public SymbolGroup(Guid objectId)
        {
            ObjectId = objectId;
            // A group that has just been built needs no save until its content changes.
            IsModified = false; // since this is new we dont need a save just yet                        
        }

        #region IDataCollection Implementation
        object IDataCollection.Find(Guid objectId)
        {
            return Find(objectId);
        }

        #endregion

        #region IEnumerable Implementation

        /// <summary>
        ///     Creates the enumerator for this object
        /// </summary>
        /// <returns>New enumerator</returns>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion

        #region Internal Helpers

        private void MoveOthersUpFrom(int position)
        {
            // Works from the highest position down, so each entry moves into a slot that has
            // already been vacated.
            foreach (var o in GroupMap.Where(p => p.Position >= position).OrderByDescending(o => o.Position)) o.Position += 1;
        }

        private void SetReadonly(bool value)
        {
            // Interlocked keeps the flag change atomic for readers on other threads.
            Interlocked.Exchange(ref _readOnly, value ? 1 : 0);
        }

        /// <summary>
        /// Renumbers every entry except the parked one so that targetPosition is left free. A
        /// negative target throws before any position changes.
        /// </summary>
        private void ShiftItems(int current, int targetPosition)
        {
            if (targetPosition < 0)
                throw new IndexOutOfRangeException();

            // When the position does not change, every entry at or after it moves up by one. The
            // parked entry is not among them, so the slot stays free for it to return to.
            if (current == targetPosition)
            {
                foreach (var entry in GroupMap.Where(p => p.Position >= current).OrderBy(o => o.Position))
                    entry.Position++;
            }
            else if (current > targetPosition)
            {
                // a positional move up in the list
                foreach (var entry in GroupMap.Where(p => p.Position >= targetPosition && p.Position < current)) entry.Position++;
            }
            else
            {
                // a positional move down in the list                
                foreach (var g in GroupMap.Where(p => p.Position > current && p.Position <= targetPosition))
                    g.Position--;
            }
        }

        #endregion
    }
}
