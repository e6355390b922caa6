/*
 * Entity with modification info that owns a property collection and a property group. AddProperty
 * takes either a ready property or a name and value and returns an IDataProperty. Removal works by
 * instance or by name, and ClearProperties removes all of them.
 */
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.Data.Contracts.Entity
{
	#region IEntityWithProperties

	public interface IEntityWithProperties : IDataModificationInfo
	{
		IDataProperties Properties
		{ get; }

		IPropertyGroup PropertyGroup
		{ get; }

		IDataProperty AddProperty(IDataProperty property);
		IDataProperty AddProperty(string name, object value);
		void ClearProperties();
		void RemoveProperty(IDataProperty property);
		void RemoveProperty(string name);
	}

	#endregion // IEntityWithProperties
}
