using System;
using System.Threading.Tasks;

namespace braraVio.Data.Entity.Contracts
{
    /// <summary>
    ///     DataCollection, supports all CRUD operations of dependency object on a data source.
    /// </summary>
    public interface IDataCollection
    {
        /// <summary>
        /// Adds an entity to the collection with pending database changes.
        /// </summary>
        /// <param name="entity">The entity to add.</param>
        void Add(IOrgDataEntity entity);
        
        /// <summary>
        /// Removes an entity from the current collection with pending database changes!
        /// </summary>
        /// <param name="entity">The instance of an object to remove.</param>
        /// <returns>true if the entity could be removed otherwise false.</returns>
        bool Remove(IOrgDataEntity entity);

        /// <summary>
        /// Gets a entity with the supplied <paramref name="objectId" /> (Guid) or null if one couldnt be found.
        /// </summary>
        /// <param name="objectId">
        /// The unique identifier of the object (defaults to ObjectId).
        /// </param>
        /// <returns>An instance of the requested entity from the collection or null.</returns>
        /// <exception cref="braraVio.Data.Public.Diagnostics.UnexpectedErrorException">
        /// Unexpected Error - should not happen!
        /// </exception>
        object Find(Guid objectId);

        /// <summary>
        ///    Saves any pending changes to the database.
        /// </summary>
        void Save();
        
        /// <summary>
        /// Calls save method asynchronously.
        /// </summary>
        /// <returns>An awaitable Task object.</returns>
        Task SaveAsync();
    }
}
