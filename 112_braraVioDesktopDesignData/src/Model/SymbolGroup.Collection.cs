using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data.Entity;
using System.Linq;
using System.Threading.Tasks;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Desktop.Design.Contracts;
using braraVio.Common.Diagnostics;

namespace braraVio.Desktop.Design.Data.Model
{
    /// <summary>
    /// The collection members of a symbol group that the other part calls: its symbols are the
    /// GroupMap entries, stored and not yet saved, less the stored ones removed since.
    /// </summary>
    public partial class SymbolGroup
    {
        /// <summary>
        /// Adds the symbol at the position; a negative or too large position appends it, any other
        /// moves the entries from that position on up by one.
        /// </summary>
        public void Add(ISymbol item, int position)
        {
            var symbol = item.ArgumentNotNull(nameof(item)).ArgumentIsOfType<Symbol>();
            if (IsReadOnly)
                throw new InvalidOperationException($"SymbolGroup {ObjectId} is read only");

            lock (_syncLock)
            {
                if (GroupMap.Any(p => p.SymbolObjectId == symbol.ObjectId))
                    throw new DuplicateEntryException(symbol.ObjectId);

                _deletedItems?.RemoveWhere(p => p.SymbolObjectId == symbol.ObjectId);
                if (position < 0 || position > GroupMap.Count)
                    position = GroupMap.Count == 0 ? 0 : GroupMap.Max(p => p.Position) + 1;
                else
                    MoveOthersUpFrom(position);

                GroupMap.Add(new SymbolGroupMap(this, symbol, position));
            }

            OnCollectionChanged(NotifyCollectionChangedAction.Add, symbol);
            OnPropertyChanged(nameof(Symbols));
        }

        /// <summary>
        /// Empties the local entries, as SetOrder does before it adds them back in their new order.
        /// </summary>
        public void Clear()
        {
            lock (_syncLock)
            {
                GroupMap.Clear();
                _deletedItems?.Clear();
            }

            OnCollectionCleared();
        }

        public bool Contains(Guid objectId) =>
            Contains(p => p.SymbolObjectId == objectId, db => db.Set<SymbolGroupMap>().Any(p => p.GroupObjectId == ObjectId && p.SymbolObjectId == objectId));

        /// <summary>
        /// Names are compared without regard to case.
        /// </summary>
        public bool Contains(string name) =>
            Contains(p => string.Equals(p.SymbolElement?.Name, name, StringComparison.OrdinalIgnoreCase),
                     db => db.Set<SymbolGroupMap>().Any(p => p.GroupObjectId == ObjectId && p.SymbolElement.Name == name));

        private bool Contains(Func<SymbolGroupMap, bool> match, Func<DesignDataContext, bool> stored)
        {
            lock (_syncLock)
            {
                if (_deletedItems?.Any(match) == true)
                    return false;
                if (GroupMap.Any(match))
                    return true;
            }

            if (_ignoreBackstore)
                return false;

            using (var db = CreateSafeDataContext<DesignDataContext>())
            {
                return stored(db);
            }
        }

        /// <summary>
        /// A group holds existing symbols; it creates none.
        /// </summary>
        public ISymbol Create(string name) => throw new NotSupportedException();

        /// <summary>
        /// The local position of the symbol, -1 when it is no local entry.
        /// </summary>
        public int GetItemPosition(Guid objectId) => GroupMap.FirstOrDefault(p => p.SymbolObjectId == objectId)?.Position ?? -1;

        /// <summary>
        /// Reloads the stored entries with their symbols' images, as MoveItem does; with the
        /// backstore ignored only when forced.
        /// </summary>
        public void Refresh(bool enforceRefresh = false)
        {
            if (_ignoreBackstore && !enforceRefresh)
                return;

            using (var db = CreateSafeDataContext<DesignDataContext>())
            {
                db.Entry(this).State = EntityState.Unchanged;
                db.Entry(this).Collection(c => c.GroupMap).Load();
                foreach (var member in GroupMap.Where(p => p.SymbolElement != null))
                    db.Entry(member.SymbolElement).Reference(c => c.ImageElement).Load();
            }
        }

        /// <summary>
        /// Takes the symbol out of the group; a stored entry is remembered as deleted.
        /// </summary>
        public bool Remove(Guid objectId)
        {
            SymbolGroupMap entry;
            lock (_syncLock)
            {
                entry = GroupMap.FirstOrDefault(p => p.SymbolObjectId == objectId);
                if (entry == null)
                    return false;

                GroupMap.Remove(entry);
                if (entry.UniqueId != 0)
                    (_deletedItems ??= new HashSet<SymbolGroupMap>()).Add(entry);
            }

            OnCollectionChanged(NotifyCollectionChangedAction.Remove, entry.SymbolElement);
            OnPropertyChanged(nameof(Symbols));
            return true;
        }

        public Task SaveAsync()
        {
            Save();
            return Task.CompletedTask;
        }

        Task IDataCollection.SaveAsync<TContext>(TContext context) => SaveAsync(context.ArgumentIsOfType<DbContext>());
    }
}
