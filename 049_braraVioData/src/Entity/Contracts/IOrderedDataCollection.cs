using System;

namespace braraVio.Data.Entity.Contracts
{
    /// <summary>
    ///     DataCollection, supports all CRUD operations of dependency object on a data source.
    /// </summary>
    /// <typeparam name="TEntity">Dependency entity type</typeparam>
    public interface IOrderedDataCollection<TEntity> : IDataCollection<TEntity>
        where TEntity : class, IOrgDataEntity
    {
        /// <summary>
        /// Gets the position.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <returns>int.</returns>
        /// <exception cref="braraVio.Data.Public.Diagnostics.EntityNotFoundException">Entity not found: @item</exception>
        int GetItemPosition(TEntity item);


        /// <summary>
        /// Gets the position.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <returns>int.</returns>
        /// <exception cref="braraVio.Data.Public.Diagnostics.EntityNotFoundException"></exception>
        int GetItemPosition(Guid objectId);


        /// <summary>
        /// Gets the position.
        /// </summary>
        /// <param name="name">The object name.</param>
        /// <returns>int.</returns>
        /// <exception cref="braraVio.Data.Public.Diagnostics.EntityNotFoundException">Entity not found: name</exception>
        int GetItemPosition(string name);

        /// <summary>
        /// Moves the item.
        /// </summary>
        /// <param name="item">The item.</param>
        /// <param name="targetPosition">The target position.</param>
        /// <param name="inserting">if set to <c>true</c> [inserting].</param>
        /// <returns>int.</returns>
        int MoveItem(TEntity item, int targetPosition, bool inserting = false);

        /// <summary>
        /// Moves the item.
        /// </summary>
        /// <param name="objectId">The object id.</param>
        /// <param name="targetPosition">The target position.</param>
        /// <returns>int.</returns>
        int MoveItem(Guid objectId, int targetPosition);

        /// <summary>
        /// Sets the order.
        /// </summary>
        /// <param name="items">The items.</param>
        void SetOrder(TEntity[] items);
    }
}
