/*
 * Adds modification data to creation info. ModifiedOn is nullable and sits at editor order 99,
 * right after CreatedOn at 98.
 */
#region Using Directives

using System;

using braraVio.Data.Contracts.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataModificationInfo

	public interface IDataModificationInfo: IDataCreationInfo
	{
		[EditableProperty(IsReadonly = true, Order = 99)]
		DateTime? ModifiedOn
		{ get; set; }

		IUser Modifier
		{ get; set; }
	}

	#endregion // IDataModificationInfo
}
