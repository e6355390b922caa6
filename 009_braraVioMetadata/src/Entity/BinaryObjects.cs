/*
 * Holds the binary-object entities of a metadata store as an in-memory collection backed by a
 * database context. Items loaded so far sit in CurrentElements and removed ones in
 * DeletedElements. Name lookups check CurrentElements first, then query a short-lived data context
 * and cache any row found there. Refresh discards both lists and reloads every row. Data contexts
 * and new items are resolved from the Autofac scope of the current IMetadataContext service.
 */
using System;
using System.Collections.Generic;
using System.Data.Entity;
using System.Linq;
using Autofac;
using log4net;
using TB.ComponentModel;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Common.Collections;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Metadata.Contracts;
using braraVio.Data.Messages;

namespace braraVio.Metadata.Entity
{
	public class BinaryObjects : EntityCollectionBase<BinaryObject, DataContext>, IBinaryObjects
	{
		private static readonly ILog _logger = typeof(BinaryObjects).Logger();

		#region Properties

		public IBinaryObject this[Guid objectId] => base[objectId];

		/// <summary>
		/// The cached check ignores case. A database hit whose ObjectId is in DeletedElements
		/// counts as not found, so a pending removal stays hidden until it is saved or discarded.
		/// </summary>
		public IBinaryObject this[string name]
		{
			get
			{
				var found = CurrentElements.FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
				if (found != null)
				{
					return found;
				}
				using (var context = CreateSafeDataContext())
				{
					found = context.BinaryObjects.FirstOrDefault(p => p.Name == name);
					if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
					{
						throw new EntityNotFoundException(name);
					}
					// The row is cached so a later lookup by name or id is answered from memory.
					CurrentElements.Add(found);
					return found;
				}
			}
		}

		protected override ILog Logger => _logger;

		#endregion

		#region Methods

		public void Add(IBinaryObject item)
		{
			base.Add(item.ArgumentIsOfType<BinaryObject>());
		}

		/// <summary>
		/// Uses the same two-step lookup as the name indexer, but answers false where the indexer
		/// throws. A hit here also adds the row to CurrentElements.
		/// </summary>
		public override bool Contains(string name)
		{
			if (CurrentElements.Any(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase)))
			{
				return true;
			}
			using (var context = CreateSafeDataContext())
			{
				var found = context.BinaryObjects.FirstOrDefault(p => p.Name == name);
				if (found == null || DeletedElements.Any(p => p.ObjectId == found.ObjectId))
				{
					return false;
				}
				CurrentElements.Add(found);
				return true;
			}
		}

		public bool Contains(IBinaryObject item)
		{
			item.ArgumentNotNull(nameof(item));
			return base.Contains(item.ArgumentIsOfType<BinaryObject>());
		}

		/// <summary>
		/// Writes each enumerated item into consecutive slots, starting at arrayIndex.
		/// </summary>
		public void CopyTo(IBinaryObject[] array, int arrayIndex)
		{
			array.ArgumentNotNull(nameof(array));
			arrayIndex.ArgumentIsInRange(0, array.Length - Count + DeletedElements.Count);
			using (var enumerator = GetEnumerator())
			{
				while (enumerator.MoveNext())
				{
					array[arrayIndex++] = enumerator.Current;
				}
			}
		}

		public new IBinaryObject Create(string name)
		{
			// Autofac hands the name to the constructor parameter of type string, so the result is
			// a new, unsaved object that has not been added to this collection.
			return Scope.Resolve<IBinaryObject>(new TypedParameter(typeof(string), name));
		}

		protected override TContext CreateDataContext<TContext>()
		{
			var service = ComponentFactory.GetService<IMetadataContext>();
			return service.Scope.Resolve<TContext>();
		}

		public new IBinaryObject Find(Guid objectId)
		{
			return base.Find(objectId);
		}

		public new IEnumerator<IBinaryObject> GetEnumerator()
		{
			return base.GetEnumerator();
		}

		/// <summary>
		/// Throws if the caller lacks read permission. It also throws if changes are pending,
		/// unless enforceRefresh is true, in which case those changes are lost.
		/// </summary>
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
				// The collection stays read-only while it is rebuilt. The finally block unlocks it
				// again even if the database read throws.
				SetReadOnly(this, true);
				CurrentElements.Clear();
				// Clearing DeletedElements drops any removals that have not been saved.
				DeletedElements.Clear();
				using (var context = CreateSafeDataContext())
				{
					CurrentElements.AddRange(context.BinaryObjects);
				}
			}
			finally
			{
				SetReadOnly(this, false);
			}
		}

		public bool Remove(IBinaryObject item)
		{
			// Removal goes by ObjectId, so any instance with the same id removes the cached entry.
			return Remove(item.ArgumentNotNull(nameof(item)).ObjectId);
		}

		#endregion

		protected override ILifetimeScope Scope => ComponentFactory.GetService<IMetadataContext>().Scope;
	}
}
