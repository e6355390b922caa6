/*
 * Permission entity with properties and translations. It has a required, get-only DisplayName, a
 * comment and a Windows SID. It lists its tenants, users and sub-permissions and can add, remove
 * or clear sub-permissions.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

#region Using Directives

using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;

#endregion // Using Directives

namespace braraVio.Data.Contracts
{
	#region IPermission

	public interface IPermission : IEntityWithProperties, ITranslated, IDataEntityBase, ICloneable
	{
		[EditableProperty(IsRequired = true, IgnoreDefaultType = false)]
		string DisplayName
		{ get; }
		[EditableProperty(IgnoreDefaultType = false, GroupWith = "DisplayName")]
		string Comment
		{ get; set; }
		IEnumerable<ITenant> Tenants
		{ get; }
		IEnumerable<IUser> PermissionUsers
		{ get; }
		IEnumerable<IPermission> SubPermissions
		{ get; }
		string WindowsSid
		{ get; set; }

		void AddPermission(IPermission permission);
		void ClearPermissions();
		void RemovePermission(IPermission permission);
	}

	#endregion // IPermission
}
