/*
 * Tenant collections: a base with lookup and removal by name, and variants owned by a user, an
 * entity or a permission, plus permission sets tied to a user or a tenant.
 */
using System;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Metadata.Public.Model
{
	public interface ITenants
		: IDataCollection<ITenant>
	{
		ITenant this[string name] { get; }
		bool Remove(string name);
	}
	public interface IUserTenants : ITenants
	{
		IDataUser Owner { get; }
		/// <summary>
		/// A user's tenants can be added either by object id or by name.
		/// </summary>
		void Add(Guid objectId);
		void Add(string name);
		bool IsLocked(ITenant tenant);
		bool LockTenant(ITenant tenant, bool lockUser);
	}
	public interface ITenantCollection<TOwner> :
		ITenants
		where TOwner : IDataEntityBase
	{
		IDataEntityBase Owner { get; }
	}
	public interface IUserPermissions :
		IPermissions
	{
		IUser User { get; }
	}
	public interface IOrgTenantPermissions :
		IPermissions
	{
		ITenant Owner { get; }
	}
	public interface IPermissionTenants :
		ITenants
	{
		IPermission2 Owner { get; }
	}
}
