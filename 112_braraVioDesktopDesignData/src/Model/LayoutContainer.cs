/*
 * Keeps a persisted layout element that owns a set of child layout elements, stored through an
 * Entity Framework context. Children sit in an in-memory HashSet, and their order comes from each
 * child's Position value, not from set order. Lookups check that set first and then query the
 * database for rows whose parent id is this container. Removed children are moved into a deleted
 * set, which later lookups consult and which Save(context) marks as deleted before saving this
 * element and then each child. Collection changes set IsModified and raise CollectionChanged.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Common.Data;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Contracts.ComponentModel;
using Autofac;
using log4net;

namespace braraVio.Desktop.Design.Data.Model
{
	[Table("LayoutElements")]
	public partial class LayoutContainer : LayoutElement, ILayoutContainer
	{
		/// <summary>
		/// Taken only by Remove; no other member locks on it.
		/// </summary>
		private readonly object _syncLock = new object();
		/// <summary>
		/// Created lazily by ChildElements; Count and GetItemPosition read the field directly, so
		/// they return 0 or -1 without creating the set.
		/// </summary>
		private ICollection<LayoutElement> _childElements;
		/// <summary>
		/// Children removed since the last successful Save; Contains consults it, Save(context)
		/// marks each entry Deleted, and ClearDeletedItems empties it down the tree.
		/// </summary>
		private ICollection<LayoutElement> _deletedItems;

		private static readonly ILog _logger = typeof (LayoutContainer).Logger();

		#region Constructors & Destructors

		public LayoutContainer()
			: this(Guid.NewGuid())
		{
		}

		public LayoutContainer(Guid objectId)
			: base(objectId)
		{
			// Resetting IsModified makes a freshly constructed container report no pending
			// changes.
			ElementType = LayoutElementType.Template;
			IsModified = false;
		}

		#endregion

		#region Events

		/// <summary>
		/// Written as 0 or 1 through Interlocked in SetReadonly; IsReadOnly treats any nonzero
		/// value as read-only.
		/// </summary>
		private int _readOnly;
		/// <summary>
		/// Only stored and swapped by SuppressRefresh.
		/// </summary>
		private bool _suppressRefresh;
		private event NotifyCollectionChangedEventHandler _collectionChanged;

		#endregion

		#region Properties

		[NotMapped]
		public IEnumerable<ILayoutElement> Children
		{
			// Children with equal Position keep the set's enumeration order, which HashSet does
			// not define.
			get { return ChildElements.OrderBy(o => o.Position); }
		}

		public ICollection<LayoutElement> ChildElements
		{
			get { return _childElements ?? (_childElements = new HashSet<LayoutElement>()); }
		}

		public int Count
		{
			get { return _childElements?.Count ?? 0; }
		}

		private ICollection<LayoutElement> DeletedItems
		{
			get { return _deletedItems ?? (_deletedItems = new HashSet<LayoutElement>()); }
		}

		/// <summary>
		/// IsModified is set by each of the OnCollection methods, even when no handler is attached.
		/// </summary>
		public bool HasPendingChanges { get { return IsModified; } }
		
		public bool IsReadOnly
		{
			get { return _readOnly != 0; }
		}

		protected override ILog Logger
		{
			get { return _logger; }
		}

		[NotMapped]
		public LayoutElement ParentElement { get; set; }

		#endregion

		#region Properties

		[NotMapped]
		protected override ILifetimeScope Scope => MetadataInstance.Scope;

		#endregion


		public event NotifyCollectionChangedEventHandler CollectionChanged
		{
			add { _collectionChanged += value; }
			remove { _collectionChanged -= value; }
		}

		/// <summary>
		/// Actions other than Add and Remove still set IsModified but raise no event.
		/// </summary>
		protected void OnCollectionChanged(NotifyCollectionChangedAction action, ILayoutElement item)
		{
			IsModified = true;

			// Copying the delegate to a local keeps the null check and the call on the same
			// handler list.
			var @event = _collectionChanged;
			if (@event == null)
				return;

			switch (action)
			{
				case NotifyCollectionChangedAction.Add:
					@event(this,
						new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, new object[] {item}));
					break;
				case NotifyCollectionChangedAction.Remove:
					@event(this,
						new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, new object[] {item}));
					break;
			}
		}

		protected void OnCollectionCleared()
		{
			IsModified = true;
			_collectionChanged?.Invoke(this, new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Reset));
		}

		protected void OnCollectionRefreshed(object[] oldItems, object[] newItems)
		{
			IsModified = true;
			var @event = _collectionChanged;
			// The Replace constructor takes the new items before the old ones.
			var args = new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Replace, newItems, oldItems);
			if (@event == null)
				return;
			@event(this, args);
		}

		protected void OnCollectionMoved(ILayoutElement item, int oldIndex, int newIndex)
		{
			IsModified = true;
			
			// Event args are built as (items, newIndex, oldIndex), so the target position comes
			// first.
			_collectionChanged?.Invoke(
				this,
				new NotifyCollectionChangedEventArgs(
					NotifyCollectionChangedAction.Move,
					new object[] {item},
					newIndex,
					oldIndex));
		}

		public void Add(ILayoutElement item)
		{
			item = item.ArgumentNotNull(nameof(item));

			var index = item.Position;
			// A Position of 0 is passed on as -1; any other value, e.g. 3, is passed unchanged to
			// Add(item, index).
			if (index == 0) index = -1;

			Add(item, index);
		}

		/// <summary>
		/// Appends a loaded child without raising events or touching IsModified; with two children
		/// already present, the new one gets Position 2. A duplicate ObjectId throws
		/// DuplicateEntryException.
		/// </summary>
		internal void AddFromDatastore(ILayoutElement element)
		{
			var layoutElement = element.ArgumentIsOfType<LayoutElement>();

			// The null check avoids creating the set just to test it.
			if (_childElements != null &&
				_childElements.Any(p => p.ObjectId == element.ObjectId))
			{
				throw new DuplicateEntryException(element.ObjectId);
			}

			element.Position = ChildElements.Count;
			ChildElements.Add(layoutElement);
		}

		public void Add(IDataEntityBase entity)
		{
			Add(entity.ArgumentIsOfType<ILayoutElement>());
		}

		/// <summary>
		/// Emptying DeletedItems as well means earlier removals are no longer deleted by the next
		/// Save.
		/// </summary>
		public void Clear()
		{
			Logger.Debug($"Clearing child elements in TabItem {Name}");
			ChildElements?.Clear();
			DeletedItems?.Clear();
			OnCollectionCleared();
		}

		public bool Contains(ILayoutElement item)
		{
			item = item.ArgumentNotNull(nameof(item));
			return Contains(item.ObjectId);
		}


		/// <summary>
		/// An in-memory match wins; otherwise a child already in DeletedItems reports false even if
		/// its row still exists, and only then is the database queried by parent id.
		/// </summary>
		public bool Contains(Guid objectId)
		{
			if (ChildElements?.Any(p => p.ObjectId == objectId) == true) return true;

			using (var ctx = CreateSafeDataContext<DesignDataContext>())
			{
				if (DeletedItems.Any(p => p.ObjectId == objectId)) return false;
				var ownerId = ObjectId;
				return ctx.Elements.Any(p => p.ParentObjectId == ownerId && p.ObjectId == objectId);
			}
		}

		public bool Contains(string name)
		{
			// The in-memory comparison ignores case, while the database comparison is translated
			// to SQL and follows the database's collation.
			if (ChildElements?.Any(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase)) == true) return true;
			using (var ctx = CreateSafeDataContext<DesignDataContext>())
			{
				if (DeletedItems.Any(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase))) return false;
				var ownerId = ObjectId;
				return ctx.Elements.Any(p => p.ParentObjectId == ownerId && p.Name == name);
			}
		}


		public void CopyTo(ILayoutElement[] array, int arrayIndex)
		{
			array = array.ArgumentNotNull(nameof(array));
			arrayIndex.ArgumentIsInRange(0, array.Length - ChildElements.Count + 1);
			ChildElements.Count.ArgumentIsInRange(0, array.Length);

			foreach (var item in Children)
			{
				array[arrayIndex++] = item;
			}
		}

		public ILayoutElement Create(string name)
		{
			throw new NotSupportedException();
		}

		public ILayoutElement Find(Guid objectId)
		{
			// Falls back to a key lookup of any LayoutElement in the database; the result is not
			// added to ChildElements.
			var element = ChildElements?.FirstOrDefault(p => p.ObjectId == objectId);
			if (element != null) return element;

			using (var ctx = CreateSafeDataContext<DesignDataContext>())
			{
				return ctx.Set<LayoutElement>().Find(objectId);
			}
		}


		public IEnumerator<ILayoutElement> GetEnumerator()
		{
			return ChildElements?.OrderBy(o => o.Position).Cast<ILayoutElement>().GetEnumerator() ??
			       new List<ILayoutElement>().GetEnumerator();
		}

		public int GetItemPosition(ILayoutElement item)
		{
			item = item.ArgumentNotNull(nameof(item));
			return GetItemPosition(item.ObjectId);
		}

		public int GetItemPosition(Guid objectId)
		{
			return _childElements?.FirstOrDefault(p => p.ObjectId == objectId)?.Position ?? -1;
		}

		public int GetItemPosition(string name)
		{
			return _childElements?.FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase))?.Position ?? -1;
		}

		/// <summary>
		/// Attaches this instance as Unchanged, reloads its columns and its children, then runs the
		/// base load; with recursive, every container child loads its descendants through the same
		/// context.
		/// </summary>
		protected override T LoadFromDatastore<T>(Guid objectId, bool recursive = false)
		{
			ObjectId = objectId;

			using (var ctx = CreateSafeDataContext<DesignDataContext>())
			{
				ctx.Entry(this).State = EntityState.Unchanged;
				ctx.Entry(this).Reload();
				ctx.Entry(this).Collection(col => col.ChildElements).Load();

				base.LoadFromDatastore<LayoutElement>(objectId, recursive);

				if (recursive)
				{
					foreach (var child in ChildElements.OfType<LayoutContainer>())
					{
						child.LoadDescendants(ctx, true);
					}
				}

				return (T)((object)this);
			}
		}

		/// <summary>
		/// Loads only this level's children unless recursive is true.
		/// </summary>
		internal virtual void LoadDescendants(DesignDataContext context, bool recursive = false)
		{
			context.Entry(this).Collection(col => col.ChildElements).Load();
			if (!recursive) return;
			foreach (var child in ChildElements.OfType<LayoutContainer>())
			{
				child.LoadDescendants(context, true);
			}
		}


		/// <summary>
		/// Under the lock, the matching in-memory child, or the passed element itself when none
		/// matches, goes into DeletedItems, so Save deletes its row even if it was never loaded.
		/// The result is true when no in-memory match exists. Positions are then renumbered and the
		/// event is raised outside the lock.
		/// </summary>
		public bool Remove(ILayoutElement item)
		{
			Logger.Debug(string.Format("Removing item {0} [{1}] from TabControl {2} [{3}]",
				item?.ObjectId,
				item?.Name,
				ObjectId,
				Name));

			var entry = item.ArgumentIsOfType<LayoutElement>();

			bool result = true;
			LayoutElement realItem;

			lock (_syncLock)
			{
				realItem = ChildElements?.FirstOrDefault(p => p.ObjectId == entry.ObjectId);

				if (realItem != null)
				{
					DeletedItems.Add(realItem);

					result = ChildElements.Remove(realItem);
				}
				else
				{
					DeletedItems.Add(entry);
				}

				ReorderElements(entry.Position);
			}

			OnCollectionChanged(NotifyCollectionChangedAction.Remove, realItem);
			
			return result;
		}

		/// <summary>
		/// For a stored container (UniqueId nonzero), children are reloaded from the database,
		/// which can bring back rows already removed, so entries in DeletedItems are taken out
		/// again. Then positions from the given one onward are renumbered: children at 0, 1, 3 with
		/// position 2 leave the third child at 2.
		/// </summary>
		private void ReorderElements(int position)
		{
			if (UniqueId != 0)
			{
				using (var context = CreateSafeDataContext<DesignDataContext>())
				{
					context.Set<LayoutElement>().Attach(this);
					context.Entry(this).Collection(c => c.ChildElements).Load();

					foreach (var deletedItem in DeletedItems)
					{
						var deletedFromCollection =
							ChildElements.FirstOrDefault(p => p.ObjectId == deletedItem.ObjectId);

						if (deletedFromCollection != null)
						{
							ChildElements.Remove(deletedFromCollection);
						}
					}
				}
			}

			var children = ChildElements.OrderBy(o => o.Position).ToArray();

			for (var i = position; i < Count; i++)
			{
				children[i].Position = i;
			}
		}

		public bool Remove(IDataEntityBase entity)
		{
			return Remove(entity.ArgumentIsOfType<ILayoutElement>());
		}

		public bool Remove(Guid objectId)
		{
			if (!Contains(objectId))
			{
				throw new EntityNotFoundException(objectId);
			}
			// Contains may succeed through the database alone, so the element is looked up with
			// Find, which also falls back to the database.
			return Remove(Find(objectId));
		}

		public bool Remove(string name)
		{
			if (!Contains(name))
			{
				throw new EntityNotFoundException(name);
			}
			// Contains may succeed through the database alone, so the element is then read from there.
			var element = ChildElements.FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
			if (element == null)
			{
				using (var ctx = CreateSafeDataContext<DesignDataContext>())
				{
					var ownerId = ObjectId;
					element = ctx.Elements.FirstOrDefault(p => p.ParentObjectId == ownerId && p.Name == name);
				}
			}
			return Remove(element);
		}

		/// <summary>
		/// When the context has no current transaction, one is begun here and, with the flag set,
		/// committed here. The IX_LayoutElements_ParentPosition index is disabled during the save
		/// and rebuilt in finally on success or failure. Deleted sets are cleared only after
		/// SaveChanges succeeds; any failure rolls back, is logged and rethrown.
		/// </summary>
		public override void Save()
		{
			try
			{
				using (var context = Scope.Resolve<DesignDataContext>())
				{
					DbContextTransaction transaction = null;
					var hasExternalTransaction = false;
					try
					{
						transaction = context.Database.CurrentTransaction;
						if (transaction == null)
						{
							hasExternalTransaction = true;
							transaction = context.Database.BeginTransaction();
						}

						SqlHelper.ExecuteCommand(@"ALTER INDEX IX_LayoutElements_ParentPosition ON [org].[LayoutElements] DISABLE;", context, transaction);

						Save(context);

						context.SaveChanges();
						ClearDeletedItems();

						if (hasExternalTransaction)
						{
							transaction?.Commit();
						}
					}
					catch
					{
						transaction?.Rollback();
						throw;
					}
					finally
					{
						SqlHelper.ExecuteCommand(@"ALTER INDEX IX_LayoutElements_ParentPosition ON [org].[LayoutElements] REBUILD;", context, transaction);
					}
				}
			}
			catch (Exception e)
			{
				_logger.Error(e);
				throw;
			}
		}

		/// <summary>
		/// Deleted entries are marked first, then this element is saved, then each child; a list
		/// copy is enumerated so changes to the set during child saves do not break the loop.
		/// </summary>
		public override void Save<TContext>(TContext context)
		{
			if (_deletedItems != null)
			{
				foreach (var p in _deletedItems)
				{
					context.Entry(p).State = EntityState.Deleted;
				}
			}

			base.Save(context);

			if (ChildElements != null)
			{
				foreach (var child in ChildElements.ToList())
				{
					child.Save(context);
				}
			}
		}

		/// <summary>
		/// The array must hold exactly the current children, each once; positions then follow array
		/// order, so [c, a, b] gives c 0, a 1, b 2. No event is raised and IsModified is not set.
		/// </summary>
		public void SetOrder(ILayoutElement[] items)
		{
			items.ArgumentNotNull(nameof(items));
			items.Length.ArgumentIsInRange(ChildElements.Count, ChildElements.Count);

			if (items.Select(s => s.ObjectId).Distinct().Count() != ChildElements.Count ||
			    items.Any(item => ChildElements.All(p => p.ObjectId != item.ObjectId)))
				throw new ArgumentException("The array contains at least one duplicate item, or an item, which is not in the collection");

			for (var idx = 0; idx < items.Length; idx++)
			{
				var item = ChildElements.First(p => p.ObjectId == items[idx].ObjectId);
				item.Position = idx;
			}
		}

		/// <summary>
		/// Returns the previous value so a caller can restore it afterwards.
		/// </summary>
		public bool SuppressRefresh(bool suppress)
		{
			var value = _suppressRefresh;
			_suppressRefresh = suppress;
			return value;
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}

		public override string ToString()
		{
			return string.Format("LayoutContainer: {0} [{1}] items={2}", ObjectId, Name, Count);
		}

		#region IDataCollection

		object IDataCollection.Find(Guid objectId)
		{
			return Find(objectId);
		}
		#endregion

		#region IOrderedDataCollection<ILayoutElement>

		/// <summary>
		/// The item is parked at int.MinValue so the range filters in ShiftItems skip it. With a0
		/// b1 c2 d3, moving d to 1 shifts b and c to 2 and 3; moving b to 3 instead shifts c and d
		/// down to 1 and 2. Returns the target position.
		/// </summary>
		public int MoveItem(ILayoutElement item, int targetPosition, bool inserting = false)
		{
			var entry = item.ArgumentNotNull(nameof(item)).ArgumentIsOfType<LayoutElement>();

			var position = item.Position;
			entry.Position = int.MinValue;
			ShiftItems(position, targetPosition);
			entry.Position = targetPosition;

			OnCollectionMoved(entry, position, targetPosition);
			OnPropertyChanged(nameof(Children));

			return entry.Position;
		}

		public int MoveItem(Guid objectId, int targetPosition)
		{
			throw new NotSupportedException();
		}

		#endregion

		#region Private Methods

		private void MoveOthersUpFrom(int position)
		{
			// Going from the highest position down, each child at or above position is
			// incremented.
			foreach(var o in ChildElements.Where(p => p.Position >= position).OrderByDescending(o => o.Position))
			{
				o.Position++;
			}
		}

		private void ClearDeletedItems()
		{
			_deletedItems?.Clear();
			if (_childElements == null) return;
			// Recurses into container children so the whole tree forgets its pending deletions.
			foreach (var child in _childElements.OfType<LayoutContainer>())
			{
				child.ClearDeletedItems();
			}
		}

		private void SetReadonly(bool value)
		{
			Interlocked.Exchange(ref _readOnly, value ? 1 : 0);
		}

		/// <summary>
		/// A negative target throws IndexOutOfRangeException. Equal positions move every child at
		/// or above current up by one, leaving current free.
		/// </summary>
		private void ShiftItems(int current, int targetPosition)
		{
			if (targetPosition < 0)
			{
				throw new IndexOutOfRangeException();
			}

			if (current == targetPosition)
			{
				foreach (var o in ChildElements.Where(p => p.Position >= current).OrderBy(o => o.Position))
				{
					o.Position++;
				}
				return;
			}


			if (current > targetPosition)
			{
				foreach (var layoutElement in ChildElements.Where(p => p.Position >= targetPosition && p.Position < current))
				{
					layoutElement.Position++;
				}
			}
			else
			{
				foreach (var layoutElement in ChildElements.Where(p => p.Position > current && p.Position <= targetPosition))
				{
					layoutElement.Position--;
				}
			}
		}

		#region Thread safe methods

		public Task SaveAsync()
		{
			throw new NotSupportedException();
		}

		Task IDataCollection.SaveAsync<TContext>(TContext context)
		{
			throw new NotSupportedException();
		}


		#endregion

		#endregion

	}
}
