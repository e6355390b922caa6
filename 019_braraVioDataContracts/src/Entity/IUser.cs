/*
 * User entity with modification info and the IUsers collection that holds users. A user carries
 * account flags, display data, Windows identity fields and workspace ids. It also has two property
 * sets, public and private, each with a nullable id and a Has flag, plus directly assigned and
 * effective permissions. The Add and Remove helpers change those sets and permissions, and Save
 * persists the user.
 */
#region Using Directives

using System;
using System.Collections.Generic;

using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IUser

	public interface IUser : IDataModificationInfo, IDataEntityBase
	{
		#region Properties

		/// <summary>
		/// EditableProperty sets editor placement. AdminMode comes at order 100, and the GroupWith
		/// names place a field next to DisplayName, Name or CanChangePassword.
		/// </summary>
		[EditableProperty(Order = 100, IgnoreDefaultType = false)]
		AdministrationMode AdminMode
		{ get; set; }

		[EditableProperty(IgnoreDefaultType = false)]
		bool CanChangePassword
		{ get; set; }

		[EditableProperty(IgnoreDefaultType = false, GroupWith = "DisplayName")]
		string Comment
		{ get; set; }

		Guid CurrentWorkspaceId
		{ get; }

		[EditableProperty(IgnoreDefaultType = false, GroupWith = "Name", IsRequired = true)]
		string DisplayName
		{ get; set; }

		bool HasPrivateProperties
		{ get; }

		bool HasPublicProperties
		{ get; }

		string ImageKey
		{ get; set; }

		bool IsAdministrator
		{ get; }

		bool IsBuiltIn
		{ get; }

		/// <summary>
		/// IsLocked and IsRetired have setters in code but are marked read-only for the editor.
		/// </summary>
		[EditableProperty(IgnoreDefaultType = false, IsReadonly = true)]
		bool IsLocked
		{ get; set; }

		[EditableProperty(IgnoreDefaultType = false, IsReadonly = true)]
		bool IsRetired
		{ get; set; }

		string LockReason
		{ get; set; }

		Guid MobileWorkspaceId
		{ get; }

		[EditableProperty(IgnoreDefaultType = false, GroupWith = "CanChangePassword")]
		bool MustChangePassword
		{ get; set; }

		[EditableProperty(IgnoreDefaultType = false)]
		string PreferredLocale
		{ get; set; }

		string WindowsSid
		{ get; set; }

		string WindowsName
		{ get; set; }

		#endregion // Properties

		IPermissions Permissions
		{ get; }

		/// <summary>
		/// Kept apart from Permissions, which lists the directly assigned permissions.
		/// </summary>
		IEnumerable<IPermission> PermissionsEffective
		{ get; }

		IDataProperties PrivateProperties
		{ get; }

		Guid? PrivatePropertiesId
		{ get; }

		IDataProperties PublicProperties
		{ get; }

		Guid? PublicPropertiesId
		{ get; }

		void AddPrivateProperty(IDataProperty property);
		void AddPrivateProperty(string name, object value);
		void AddPublicProperty(IDataProperty property);
		void AddPublicProperty(string name, object value);

		/// <summary>
		/// Both permission methods take object, so the accepted argument types are left to the
		/// implementation.
		/// </summary>
		void AssignPermission(object permission);
		void DeletePermission(object permission);

		/// <summary>
		/// Removal takes an object that the parameter name says is either an id or a name.
		/// </summary>
		void RemovePrivateProperty(object objectIdOrName);
		void RemovePublicProperty(object objectIdOrName);

		void Save();
	}

	#endregion // IUser

	#region IUsers

	/// <summary>
	/// Adds name lookup through an indexer and Find(string), and removal by name.
	/// </summary>
	public interface IUsers : IDataCollection<IUser>
	{
		IUser this[string name]
		{ get; }

		IUser Find(string name);

		bool Remove(string name);
	}

	#endregion // IUsers
}
