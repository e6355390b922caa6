/*
 * Base contract for data entities: change notification, JSON serialization and cloning, identity
 * through ObjectId and UniqueId, and IsNew and IsModified state. Name is marked required with
 * editor order 0.
 */
#region Using Directives

using System;
using System.ComponentModel;

using braraVio.Common.Contracts.Json;
using braraVio.Data.Contracts.ComponentModel;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataEntityBase

	public interface IDataEntityBase: INotifyPropertyChanged, IJsonSerializable, ICloneable
	{
		bool IsModified
		{ get; }

		bool IsNew
		{ get; }

		[EditableProperty(IsRequired = true, IgnoreDefaultType = false, Order = 0)]
		string Name
		{ get; set; }

		Guid ObjectId
		{ get; }

		int UniqueId
		{ get; }
	}

	#endregion // IDataEntityBase
}
