/*
 * Read-only view of a tenant's users that still allows Add and Remove by user, Guid or name, plus
 * a Count, an Owner and a Refresh whose enforceRefresh flag defaults to false.
 */
using System;
using braraVio.Data.Contracts.Collections;

namespace braraVio.Data.Contracts.Entity
{
	#region ITenantUsers

	public interface ITenantUsers : IReadOnlyDataCollection<IUser>
	{
		// Indexers to support Databinding
		IUser this[string name]
		{ get; }

		IUser this[IUser item]
		{ get; }

		/// <summary>
		/// Contains by user instance sits next to the inherited Contains by Guid and by name.
		/// </summary>
		bool Contains(IUser entity);

		int Count
		{ get; }

		ITenant Owner
		{ get; }

		void Add(IUser user);

		void Add(Guid objectId);

		void Add(string name);

		bool Remove(IUser user);
		bool Remove(Guid objectId);
		bool Remove(string name);

		void Refresh(bool enforceRefresh = false);
	}

	#endregion // ITenantUsers
}
