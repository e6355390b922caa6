/*
 * Keeps one table's ordered set of user mark expressions by merging rows stored in the database
 * for that table's id with in-memory state: CurrentElements holds loaded and newly added items,
 * where UniqueId 0 marks an unsaved item, and DeletedElements holds pending removals. Lookups
 * search memory first, fall back to a query and cache any hit. Count and enumeration combine
 * stored rows with unsaved ones and subtract deletions. Refresh reloads from the store, while Save
 * applies the deletions and saves new or modified items through a context the caller supplies.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Entity;
using System.Linq;
using Autofac;
using log4net;
using braraVio.Common.Contracts;
using braraVio.Common.Data;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Entity
{
	public class UserMarkExpressions : OrderedEntityCollectionBase<UserMarkExpression, DataContext>, IUserMarkExpressions
	{
		private TableDescriptor _tableEntry;

		/// <summary>
		/// A missing id throws EntityNotFoundException here, whereas Find returns null for the same
		/// case.
		/// </summary>
		public IUserMarkExpression this[Guid objectId] => Contains(objectId) ? CurrentElements.FirstOrDefault(p => p.ObjectId == objectId) : throw new EntityNotFoundException(objectId);

		public IUserMarkExpression this[string name] => Contains(name) ? CurrentElements.FirstOrDefault(p => p.Name == name) : throw new EntityNotFoundException(name);

		public IUserMarkExpression this[int position]
		{
			get
			{
				// Memory is checked first. On a miss the row with this table id and position is
				// queried and cached in CurrentElements, so later lookups skip the database. If no
				// row matches, EntityNotFoundException is thrown.
				var instance = CurrentElements.FirstOrDefault(p => p.Position == position);
				if (instance != null) return instance;
				using (var context = CreateSafeDataContext<DataContext>())
				{
					instance = context.UserMarkExpressions.FirstOrDefault(p => p.TableObjectId == TableObjectId && p.Position == position);
					if (instance == null) throw new EntityNotFoundException(position);
					CurrentElements.Add(instance);
					return instance;
				}
			}
		}

		public override int Count
		{
			get
			{
				using var context = CreateSafeDataContext<DataContext>();
				// Queries the database on every read. For example, 5 stored rows plus 2 unsaved
				// additions minus 1 pending deletion gives 6.
				return context.UserMarkExpressions.Count(p => p.TableObjectId == TableObjectId) + CurrentElements.Count(p => p.UniqueId == 0) - DeletedElements.Count;
			}
		}

		private static readonly ILog _logger = typeof(UserMarkExpression).Logger();
		protected override ILog Logger => _logger;

		protected override ILifetimeScope Scope => MetadataInstance.Scope;

		protected override TContext CreateDataContext<TContext>()
		{
			return Scope.Resolve<TContext>(new TypedParameter(typeof(string), MetadataInstance.ConnectionString));
		}

		public ITableDescriptor Table { get => TableEntry; private set => TableEntry = value.ArgumentIsOfType<TableDescriptor>(); }

		public TableDescriptor TableEntry
		{
			get
			{
				// Only a found descriptor is cached. A null result is queried again on the next
				// read.
				if (_tableEntry != null) return _tableEntry;
				using var context = CreateDataContext<DataContext>();
				_tableEntry = context.TableDescriptors.FirstOrDefault(p => p.ObjectId == TableObjectId);
				return _tableEntry;
			}
			set
			{
				_tableEntry = value;
				// Assigning null also resets TableObjectId to Guid.Empty.
				TableObjectId = value?.ObjectId ?? Guid.Empty;
			}
		}

		public Guid TableObjectId { get; set; }

		public void Add(IUserMarkExpression item)
		{
			item = item.ArgumentNotNull(nameof(item));
			if (Contains(item)) throw new DuplicateEntryException();
			// Setting the position to the current Count appends the item. With Count 6 the new
			// item gets position 6, the next free zero-based slot.
			item.Position = Count;
			CurrentElements.Add(item.ArgumentIsOfType<UserMarkExpression>());
		}

		public bool Contains(IUserMarkExpression item)
		{
			return Contains(item.ArgumentNotNull(nameof(item)).ObjectId);
		}

		public override bool Contains(string name)
		{
			// A match found in the database is added to CurrentElements, so a later indexer call
			// by name finds it in memory.
			if (CurrentElements.Any(p => p.Name == name)) return true;
			using var context = CreateDataContext<DataContext>();
			var value = context.UserMarkExpressions.FirstOrDefault(p => p.TableObjectId == TableObjectId && p.Name == name);
			if (value == null) return false;
			CurrentElements.Add(value);
			return true;
		}

		public void CopyTo(IUserMarkExpression[] array, int arrayIndex)
		{
			array.ArgumentNotNull(nameof(array));
			arrayIndex.ArgumentIsInRange(0, array.Length + Count);
			if (arrayIndex + Count - DeletedElements.Count - 1 > array.Length) throw new IndexOutOfRangeException();
			using var enumerator = GetEnumerator();
			while (enumerator.MoveNext()) array[arrayIndex++] = enumerator.Current;
		}

		public IUserMarkExpression Create(string name)
		{
			// The container builds the item from this collection's table and the name. Add then
			// rejects duplicates and places the item at the end.
			var item = Scope.Resolve<IUserMarkExpression>(new TypedParameter(typeof(ITableDescriptor), Table), new TypedParameter(typeof(string), name));
			Add(item);
			return item;
		}

		public IUserMarkExpression Find(Guid objectId)
		{
			return Contains(objectId) ? CurrentElements.FirstOrDefault(p => p.ObjectId == objectId) : (IUserMarkExpression) default;
		}

		public IEnumerator<IUserMarkExpression> GetEnumerator()
		{
			using var context = CreateDataContext<DataContext>();
			// ToList runs the query before the context is disposed. Union with
			// ObjectIdEqualityComparer keeps one entry per ObjectId when an unsaved item matches a
			// stored row, and Except then drops pending deletions by ObjectId.
			return context.UserMarkExpressions.Where(p => p.TableObjectId == TableObjectId).ToList().Union<UserMarkExpression>(CurrentElements.OfType<UserMarkExpression>().Where(p => p.UniqueId == 0), new ObjectIdEqualityComparer()).Except<UserMarkExpression>(DeletedElements.OfType<UserMarkExpression>(), new ObjectIdEqualityComparer()).GetEnumerator();
		}

		public int GetItemPosition(IUserMarkExpression item)
		{
			return this[item].Position;
		}

		public int MoveItem(IUserMarkExpression item, int targetPosition, bool inserting = false)
		{
			return base.MoveItem(item.ArgumentIsOfType<UserMarkExpression>(), targetPosition, inserting);
		}

		public override void Refresh(bool enforceRefresh = false)
		{
			if (!CanRead) throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);
			// Reloading clears both lists, so unsaved changes would be lost. It goes ahead only
			// when enforceRefresh is true.
			if (!enforceRefresh && HasPendingChanges) throw new PendingChangesException(typeof(UserMarkExpressions));
			if (IsReadOnly) throw new ReadOnlyException();
			try
			{
				// The collection is read-only during the reload, and the finally block always
				// lifts that even if the query throws.
				SetReadOnly(this, true);
				CurrentElements.Clear();
				DeletedElements.Clear();
				using var context = CreateSafeDataContext<DataContext>();
				CurrentElements.AddRange(context.UserMarkExpressions.Where(p => p.TableObjectId == TableObjectId).OrderBy(o => o.Position));
			}
			finally
			{
				SetReadOnly(this, false);
			}
		}

		public bool Remove(IUserMarkExpression item)
		{
			return Remove(item.ArgumentNotNull(nameof(item)).ObjectId);
		}

		public override bool Remove(Guid objectId)
		{
			// Fills in stored rows that are neither in memory nor pending deletion, so the base
			// removal and Ungap work on the full set.
			if (NeedsRefresh) RefreshCurrentElements();
			var value = base.Remove(objectId);
			// Ungap runs after every removal attempt, whether or not an item was removed.
			Ungap();
			return value;
		}

		protected override void RefreshCurrentElements()
		{
			using var context = CreateSafeDataContext<DataContext>();
			var list = context.UserMarkExpressions.Where(p => p.TableObjectId == TableObjectId).ToList().Except<UserMarkExpression>(CurrentElements, new ObjectIdEqualityComparer()).Except<UserMarkExpression>(DeletedElements, new ObjectIdEqualityComparer());
			CurrentElements.AddRange(list);
		}

		public override void Save(DataContext context)
		{
			if (!CanUpdate) throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
			try
			{
				if (DeletedElements.Any())
				{
					if (!CanDelete) throw new UnauthorizedAccessException(Resources.Error_PermissionCantDelete);
					foreach (var element in DeletedElements)
					{
						// A deleted item that the context does not track yet is attached first.
						// Before attaching, its table reference is swapped for the descriptor the
						// context already tracks, so the context does not hold two instances with
						// the same key.
						var found = context.UserMarkExpressions.Local.FirstOrDefault(p => p.ObjectId == element.ObjectId);
						if (found == null)
						{
							var target = context.TableDescriptors.Local.FirstOrDefault(p => p.ObjectId == element.TableObjectId);
							if (target != null) element.TableEntry = target;
							context.UserMarkExpressions.Attach(element);
							found = element;
						}
						context.UserMarkExpressions.Remove(found);
					}
				}
				// Only new items (UniqueId 0) and modified items are saved. Unchanged loaded items
				// are skipped.
				foreach (var element in CurrentElements.OfType<DataEntity>().Where(p => p.IsModified || p.UniqueId == 0)) element.Save(context);
				DeletedElements.Clear();
				// IsModified is reset through reflection, and the null-conditional call does
				// nothing if no such property exists.
				var property = GetType().GetProperty("IsModified");
				property?.SetValue(this, false);
			}
			catch (Exception ex)
			{
				// The error is logged and rethrown. The DeletedElements.Clear call above is
				// skipped in that case, so the pending deletions are kept.
				Logger.Error(ex, Resources.Error_FailedSavingEntity);
				throw;
			}
		}

		public void SetOrder(IUserMarkExpression[] items)
		{
			// Cast throws InvalidCastException if any element is not a UserMarkExpression.
			base.SetOrder(items.ArgumentNotNull(nameof(items)).Cast<UserMarkExpression>().ToArray());
		}

		public UserMarkExpressions(Guid tableObjectId)
		{
			TableObjectId = tableObjectId;
		}

		public UserMarkExpressions(ITableDescriptor table)
		{
			// The Table setter rejects anything that is not a TableDescriptor and derives
			// TableObjectId from the descriptor.
			Table = table;
		}
	}
}
