/*
 * Tenant entity with properties: display and comment text, titles given statically or by
 * expression, a master tenant id, an assigned Permission and a built-in flag. AsPropertyValue
 * gives its database storage form.
 */
#region Using Directives

using System;

using braraVio.Data.Contracts;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region ITenant

	public interface ITenant : IEntityWithProperties, IDataEntityBase
	{
		/// <summary>
		/// Provides a formatted string for storing in the database (hosting Tenant)
		/// </summary>
		string AsPropertyValue
		{ get; }

		string Comment
		{ get; set; }

		string DisplayName
		{ get; set; }

		bool IsBuiltIn
		{ get; }

		Guid MasterTenantObjectId
		{ get; }

		IPermission Permission
		{ get; set; }

		int SqlCookie
		{ get; }

		string StaticTitle
		{ get; set; }

		string Title
		{ get; }

		string TitleExpression
		{ get; set; }

		/// <summary>
		/// Redeclares Properties with the same IDataProperties type as the member inherited from
		/// IEntityWithProperties.
		/// </summary>
		IDataProperties Properties
		{ get; }
	}
	#endregion // ITenant
}
