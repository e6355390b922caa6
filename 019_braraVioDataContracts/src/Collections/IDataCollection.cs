/*
 * Collection contracts for data entities. The non-generic IDataCollection works on IDataEntityBase
 * and returns object from Find, so code can handle any entity collection without knowing its
 * element type. IDataCollection<TEntity> joins it with the typed IDataCollectionBase, which stacks
 * ICollection, change notification and lookups by Guid or name. The ordered and owned variants add
 * positional access and an Owner.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Threading.Tasks;

using braraVio.Data.Contracts.Entity;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Collections
{
	#region IDataCollection

	public interface IDataCollection
	{
		void Add(IDataEntityBase entity);
		bool Remove(IDataEntityBase entity);
		bool Remove(Guid objectId);

		object Find(Guid objectId);
		void Refresh(bool enforceRefresh = false);

		void Save();

		Task SaveAsync();
		Task SaveAsync<TContext>(TContext context);
	}

	#endregion // IDataCollection

	#region IDataCollectionBase<TEntity>

	public interface IDataCollectionBase<TEntity> : IReadOnlyDataCollection<TEntity>, ICollection<TEntity>, INotifyCollectionChanged, IEnumerable<TEntity> where TEntity: class
	{
		bool HasPendingChanges
		{ get; }

		TEntity Create(string name);
	}

	#endregion // IDataCollectionBase<TEntity>

	#region IDataCollection<TEntity>

	/// <summary>
	/// Find is redeclared with new so that it returns TEntity. An implementer must still supply the
	/// object-returning IDataCollection.Find as well.
	/// </summary>
	public interface IDataCollection<TEntity> : IDataCollection, IDataCollectionBase<TEntity> where TEntity: class, IDataEntityBase
	{
		new TEntity Find(Guid objectId);
	}

	#endregion // IDataCollection<TEntity>

	#region IReadOnlyDataCollection<TEntity>
	/// <summary>
	/// TEntity is covariant (out), which is allowed because it only appears in output positions. An
	/// IReadOnlyDataCollection&lt;IUser&gt; can therefore be used where
	/// IReadOnlyDataCollection&lt;IDataEntityBase&gt; is expected.
	/// </summary>
	public interface IReadOnlyDataCollection<out TEntity> : IEnumerable<TEntity> where TEntity: class
	{
		TEntity this[Guid objectId]
		{ get; }

		bool Contains(Guid objectId);
		bool Contains(string name);
	}
	#endregion // IReadOnlyDataCollection<TEntity>

	#region IOrderedDataCollection<TEntity>

	public interface IOrderedDataCollection<TEntity> : IDataCollection<TEntity> where TEntity: class, IDataEntityBase
	{
		TEntity this[int position]
		{ get; }

		int GetItemPosition(TEntity item);
		int GetItemPosition(Guid objectId);
		int GetItemPosition(string name);

		/// <summary>
		/// Only the entity overload takes the inserting flag, which defaults to false; the Guid
		/// overload has no such flag.
		/// </summary>
		int MoveItem(TEntity item, int targetPosition, bool inserting = false);
		int MoveItem(Guid objectId, int targetPosition);

		void SetOrder(TEntity[] items);
	}

	#endregion // IOrderedDataCollection<TEntity>

	#region IOwnedDataCollection<TEntity, TOwner>

	/// <summary>
	/// Only TOwner is covariant, so the owner type can be widened while the entity type must match
	/// exactly.
	/// </summary>
	public interface IOwnedDataCollection<TEntity, out TOwner> : IDataCollection<TEntity> where TEntity: class, IDataEntityBase where TOwner: class, IDataEntityBase
	{
		TOwner Owner
		{ get; }
	}

	#endregion // IOwnedDataCollection<TEntity, TOwner>
}
