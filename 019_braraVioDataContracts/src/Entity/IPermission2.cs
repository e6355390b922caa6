/*
 * Two permission contracts. IPermission2 extends a permission with its nested permissions, its
 * users and Save. IPermissionAccess holds the grant, deny and clear operations for one actor and
 * AccessMode, plus a reset to defaults and the accessors that reference it.
 */
#region Using Directives

using System.Collections.Generic;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Collections;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IPermission2

	public interface IPermission2 : IPermission
	{
		IPermissions Permissions
		{ get; }

		IUsers Users
		{ get; }

		void Save();
	}

	#endregion // IPermission2

	#region IPermissionAccess

	public interface IPermissionAccess
	{
		IEnumerable<IAccessVector> ReferencingAccessors
		{ get; }

		// Allow-ACLs
		void ClearAccess(IDataEntityBase actor, AccessMode permission);
		void ClearAllAccess();
		void DenyAccess(IDataEntityBase actor, AccessMode permission);
		void GrantAccess(IDataEntityBase actor, AccessMode permission);

		/// <summary>
		/// Grants by actor id instead of by entity.
		/// </summary>
		void GrantAccess(System.Guid actorObjectId, AccessMode accessMode);

		/// <summary>
		/// Every class already satisfies this member through object.GetType.
		/// </summary>
		System.Type GetType();

		void ResetToDefault();
	}

	#endregion // IPermissionAccess
}
