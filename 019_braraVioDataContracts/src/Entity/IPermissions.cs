/*
 * Permission collection that also looks items up by name, through the indexer or FindByName, or by
 * an existing item, and can remove by name.
 */
#region Using Directives

using braraVio.Data.Contracts.Collections;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IPermissions

	public interface IPermissions : IDataCollection<IPermission>
	{
		IPermission this[string name]
		{ get; }

		IPermission this[IPermission item]
		{ get; }

		IPermission FindByName(string name);
		bool Remove(string name);
	}

	#endregion // IPermissions
}
