/*
 * Who created an entity and when. CreatedOn is get-only and shown read-only at editor order 98.
 */
#region Using Directives

using System;
using braraVio.Data.Contracts.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataCreationInfo

	public interface IDataCreationInfo
	{
		[EditableProperty(IsReadonly = true, Order = 98)]
		DateTime CreatedOn
		{ get; }

		IUser Creator
		{ get; set; }
	}

	#endregion // IDataCreationInfo
}
