/*
 * Named group of properties with a comment, built-in flag and modification info. Properties are
 * looked up by an object key, and both Add overloads return an IDataProperty.
 */
using System.Collections.Generic;

namespace braraVio.Data.Contracts.Entity
{
	#region IPropertyGroup
	public interface IPropertyGroup : IDataModificationInfo, IDataEntityBase
	{
		IDataProperty this[object key]
		{ get; }

		string Comment
		{ get; set; }

		bool IsBuiltIn
		{ get; }

		IEnumerable<IDataProperty> Properties
		{ get; }

		// Manipulation-Methods
		IDataProperty Add(IDataProperty property);

		IDataProperty Add(string name, object value);

		bool Remove(IDataProperty property);
	}

	#endregion // IPropertyGroup
}
