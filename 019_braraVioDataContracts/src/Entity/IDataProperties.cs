/*
 * Property collection that is itself an entity with modification info, an Owner and a Comment. It
 * adds name-based lookup and removal, creation from a name and value with an optional explicit
 * PropertyType, and export as a DataTable.
 */
#region Using Directives

using System.Data;

using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Messages;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataProperties

	public interface IDataProperties : IDataCollection<IDataProperty>, IDataEntityBase, IDataModificationInfo
	{
		/// <summary>
		/// This name indexer complements the Guid indexer inherited from IReadOnlyDataCollection.
		/// </summary>
		IDataProperty this[string name]
		{ get; }

		string Comment
		{ get; set; }

		IDataEntityBase Owner
		{ get; }

		IDataProperty Add(string name, object value, bool isBuiltIn = false);

		DataTable AsDataTable();

		IDataProperty Create(string name, object value, bool isBuiltIn = false);
		IDataProperty Create(string name, object value, PropertyType valueType, bool isBuiltIn = false);

		bool Remove(string name);
	}

	#endregion // IDataProperties
}
