/*
 * Four read-only flags reporting whether create, delete, read and update are allowed.
 */
#region Using Directives

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IEntityPermission
	public interface IEntityPermission
	{
		bool CanCreate { get; }
		bool CanDelete { get; }
		bool CanRead { get; }
		bool CanUpdate { get; }
	}

	#endregion // IEntityPermission
}
