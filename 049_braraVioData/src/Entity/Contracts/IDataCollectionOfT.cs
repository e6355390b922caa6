using System;

namespace braraVio.Data.Entity.Contracts
{
    /// <summary>
    /// Dependency object for <see cref="IOrgDataEntity" /> derived classes, supports all CRUD operations of dependency
    /// object on a data source.
    /// </summary>
    /// <typeparam name="TEntity">Dependency entity type</typeparam>
    public interface IDataCollection<TEntity> : IDataCollection, IDataCollectionBase<TEntity>
         where TEntity : class, IOrgDataEntity
    {
        /// <summary>
        /// Gets a entity with the supplied <paramref name="objectId" /> (Guid) or null if one couldnt be found.
        /// </summary>
        /// <param name="objectId">The unique identifier of the object (defaults to ObjectId).</param>
        /// <returns>An instance of the requested entity from the collection or null.</returns>
        new TEntity Find(Guid objectId);
    }
}
