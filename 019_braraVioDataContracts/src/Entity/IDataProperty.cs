/*
 * One named value with its PropertyType and matching SystemType, a string form in ValueAsString,
 * an optional referenced entity and id, built-in and hidden flags, and modification info.
 */
#region Using Directives

using System;

using braraVio.Common.Contracts.Json;
using braraVio.Data.Contracts.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataProperty

	public interface IDataProperty : IDataModificationInfo, IDataEntityBase
	{
		string Comment
		{ get; set; }

		bool IsBuiltIn
		{ get; }

		bool IsHidden
		{ get; }

		PropertyType PropertyType
		{ get; set; }

		Guid ReferenceObjectId
		{ get; }

		object ReferencingEntity
		{ get; set; }

		Type SystemType
		{ get; }

		object Value
		{ get; set; }

		string ValueAsString
		{ get; set; }
	}

	#endregion // IDataProperty
}
