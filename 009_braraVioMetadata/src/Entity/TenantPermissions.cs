/*
 * Tracks which permissions are assigned to one tenant, as AccessVector rows linking a permission
 * id (OwnerObjectId) to the tenant id (ReferenceObjectId). Stored rows are queried on demand and
 * cached in CurrentElements. New rows stay in memory with UniqueId 0, and removed stored rows move
 * to DeletedElements. Count and enumeration merge the database with both lists, and permission
 * objects are looked up in the security context's permission collection. Refresh throws away all
 * in-memory changes and reloads the stored rows.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Autofac;
using braraVio.Data.Common;
using braraVio.Data.Common.ComponentModel;
using braraVio.Data.Common.Collections;
using braraVio.Data.Common.Entity;
using braraVio.Data.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Public;
using braraVio.Metadata.Public.Model;
using braraVio.Security.Contracts;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;

namespace braraVio.Metadata.Entity
{
	public class TenantPermissions : EntityCollectionBase<AccessVector, DataContext>, IOrgTenantPermissions
	{
		private static readonly ILog _logger = typeof(TenantPermission).Logger();

		/// <summary>
		/// Dispatches on the runtime type of item: Guid, non-empty string, IPermission or
		/// TenantPermission. Anything else, including an empty string or null, throws
		/// InvalidCastException.
		/// </summary>
		public new IPermission this[object item]
		{
			get
			{
				if (item is Guid)
					return this[(Guid)item];
                var name = item as string;
                if (!string.IsNullOrEmpty(name))
                    return this[name];
				var value = item as IPermission;
				if (value != null)
					return this[value];
				var permission = item as TenantPermission;
				if (permission != null)
					return this[permission.PermissionObjectId];

				throw new InvalidCastException();
			}
		}

		public new IPermission this[Guid objectId]
		{
			get
			{
				// Unlike Find, an unassigned id throws here instead of returning null.
				if (!Contains(objectId))
					throw new EntityNotFoundException(objectId);
				return ComponentFactory.GetService<ISecurityContext>().Permissions.Find(objectId);
			}
		}

        public new IPermission this[string name]
        {
            get
            {
                // Contains(string) throws for names the security context does not know, so unknown
                // and unassigned names both end in EntityNotFoundException.
                if (!Contains(name))
                    throw new EntityNotFoundException(name);
                return ComponentFactory.GetService<ISecurityContext>().Permissions.FindByName(name);
            }
        }

		public new IPermission this[IPermission item]
		{
			get
			{
				Guard.ArgumentNotNull(item, nameof(item));

				return this[item.ObjectId];
			}
		}

		public ITenant Owner
		{
			get;
		}

		public void Add(IPermission permission)
		{
			Guard.ArgumentNotNull(permission, nameof(permission));

			if (Contains(permission))
				throw new DuplicateEntryException(permission.ObjectId);

			// The new row is only added to memory, with UniqueId 0, so it counts as unsaved.
			var access = Scope.Resolve<AccessVector>(
				new NamedParameter("ownerObjectId", permission.ObjectId),
				new NamedParameter("entityObjectId", Owner.ObjectId)
				);

			CurrentElements.Add(access);
		}

        /// <summary>
        /// Memory is checked before the database. A stored row already in DeletedElements counts as
        /// absent. Otherwise the row is cached in CurrentElements, which is what Remove relies on
        /// to find it.
        /// </summary>
        public override bool Contains(Guid objectId)
		{
			if (CurrentElements.Any(p => p.OwnerObjectId == objectId))
				return true;

			using (var ctx = CreateDataContext<DataContext>())
			{
				var assoc = ctx.AccessVectors.FirstOrDefault(p => p.ReferenceObjectId == Owner.ObjectId && p.OwnerObjectId == objectId);
				if (assoc == null || DeletedElements.Any(p => p.OwnerObjectId == objectId))
					return false;
				CurrentElements.Add(assoc);
				return true;
			}
		}

        public override bool Contains(string name)
        {
            var permission = ComponentFactory.GetService<ISecurityContext>().Permissions.FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
            if (permission == null)
                throw new EntityNotFoundException(name);

            if (CurrentElements.Any(p => p.OwnerObjectId == permission.ObjectId))
                return true;

            using (var ctx = CreateDataContext<DataContext>())
            {
                var assoc = ctx.AccessVectors.FirstOrDefault(p => p.ReferenceObjectId == Owner.ObjectId && p.OwnerObjectId == permission.ObjectId);
                if (assoc == null || DeletedElements.Any(p => p.OwnerObjectId == permission.ObjectId))
                    return false;
                CurrentElements.Add(assoc);
                return true;
            }
        }

        public bool Contains(IPermission item)
        {
            Guard.ArgumentNotNull(item, "IPermission");

            return Contains(item.ObjectId);
        }

        /// <summary>
        /// Stored rows plus unsaved rows minus pending deletions. For example, 3 stored, 1 added
        /// and 1 removed gives 3 + 1 - 1 = 3. The UniqueId 0 filter keeps cached stored rows from
        /// being counted twice.
        /// </summary>
        public override int Count
        {
            get
            {
                using (var ctx = CreateDataContext<DataContext>())
                {
                    var assoc = ctx.AccessVectors.Count(p => p.ReferenceObjectId == Owner.ObjectId);
                    var inmem = CurrentElements.Count(p => p.UniqueId == 0);
                    var removed = DeletedElements.Count;
                    return assoc + inmem - removed;
                }
            }
        }

		protected override ILog Logger => _logger;

		protected override TContext CreateDataContext<TContext>()
		{
			return ComponentFactory.GetService<IMetadataContext>().Scope.Resolve<TContext>();
		}

		protected override ILifetimeScope Scope => ComponentFactory.GetService<IMetadataContext>().Scope;

		public TenantPermissions(ITenant owner)
		{
			Owner = owner;
		}

		#region IDataCollection Members

		/// <summary>
		/// Always throws; the message names IPermissions as the type to create permissions with.
		/// </summary>
		public IPermission Create(string name)
		{
			throw new NotSupportedException(
				string.Format(
					Resources.Error_CreationNotSupportedUseInstead,
					typeof(IPermissions).FullName));
		}

		public IPermission Find(Guid objectId)
		{
			if (!Contains(objectId))
				return null;

			return ComponentFactory.GetService<ISecurityContext>().Permissions.Find(objectId);
		}

        public IPermission FindByName(string name)
        {
            if (!Contains(name))
                return null;

            return ComponentFactory.GetService<ISecurityContext>().Permissions.FindByName(name);
        }

        public void CopyTo(IPermission[] array, int arrayIndex)
        {
            Guard.ArgumentNotNull(array, nameof(array));
            using (var items = GetEnumerator())
                while (items.MoveNext())
                    array[arrayIndex++] = items.Current;
        }

        public IEnumerator<IPermission> GetEnumerator()
        {
            using (var ctx = CreateDataContext<DataContext>())
            {
                // ToList runs the query before the context is disposed. The rest of the chain runs
                // lazily without it.
                var assoc = ctx.AccessVectors.Where(p => p.ReferenceObjectId == Owner.ObjectId).ToList();
                var inmem = CurrentElements.Where(p => p.UniqueId == 0);

                // Union and Except use the comparer, so an in-memory row matching a stored one
                // appears once and deleted rows drop out. The inner Join skips ids the security
                // context does not know.
                return assoc.Union<AccessVector>(inmem, new ObjectIdEqualityComparer())
                    .Except<AccessVector>(DeletedElements, new ObjectIdEqualityComparer())
                    .Join(
                        ComponentFactory.GetService<ISecurityContext>().Permissions,
                        o => o.OwnerObjectId,
                        i => i.ObjectId,
                        (map, perm) => perm)
                    .GetEnumerator();
            }
        }

		public override void Refresh(bool enforceRefresh = false)
		{
			if (!CanRead)
				throw new UnauthorizedAccessException(Resources.Error_PermissionCantRead);

			// Clearing both lists below would discard unsaved changes, so they block the reload
			// unless enforceRefresh is set.
			if (!enforceRefresh && HasPendingChanges)
				throw new PendingChangesException(GetType());

			if (IsReadOnly)
				throw new ReadOnlyException();

			try
			{
				// The finally block clears the read-only flag even if the query fails.
				SetReadOnly(this, true);
				CurrentElements.Clear();
				DeletedElements.Clear();

				using (var ctx = CreateDataContext<DataContext>())
				{
					var assoc = ctx.AccessVectors.Where(p => p.ReferenceObjectId == Owner.ObjectId).ToList();
					CurrentElements.AddRange(assoc);
				}
			}
			finally
			{
				SetReadOnly(this, false);
			}
		}

		public override bool Remove(Guid objectId)
		{
			// An unassigned permission counts as already removed. For an assigned one, Contains
			// has put its row in CurrentElements, so the lookup below finds it.
			if (Find(objectId) == null)
				return true;

			var find = CurrentElements.FirstOrDefault(p => p.OwnerObjectId == objectId);
			if (find == null)
				throw new EntityNotFoundException(objectId);

			var act = CurrentElements.Remove(find);

			// A never-saved row is simply dropped. A stored row goes to DeletedElements so
			// Contains, Count and enumeration exclude it.
			if (find.UniqueId == 0)
				return act;

			DeletedElements.Add(find);

			return act;
		}

        public override bool Remove(string name)
        {
            // bereits entfernt oder nie eingetragen?
            if (!Contains(name))
                return true;

            // This lookup only supplies the permission id; Contains(name) already cached the row.
            var permission = ComponentFactory.GetService<ISecurityContext>().Permissions.FindByName(name);
            if (permission == null)
                throw new EntityNotFoundException(name);

            var find = CurrentElements.FirstOrDefault(p => p.OwnerObjectId == permission.ObjectId);
            if (find == null)
                throw new EntityNotFoundException(name);

            var act = CurrentElements.Remove(find);

            if (find.UniqueId == 0)
                return act;

            DeletedElements.Add(find);

            return act;
        }

        public bool Remove(IPermission item)
		{
			Guard.ArgumentNotNull(item, nameof(item));

			return Remove(item.ObjectId);
		}

        #endregion
	}
}
