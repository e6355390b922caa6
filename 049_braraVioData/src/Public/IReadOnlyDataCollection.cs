using System;
using System.Collections.Generic;
using braraVio.Data.Public.Diagnostics;

namespace braraVio.Data.Public
{
    /// <summary>
    /// Provides access to read-only properties or list functions of a dependency object.
    /// </summary>
    /// <typeparam name="TEntity"></typeparam>
    public interface IReadOnlyDataCollection<out TEntity> : IEnumerable<TEntity> where TEntity : class
    {
        /// <summary>
        /// Gets the specified <typeparamref name="TEntity" /> by its unique ObjectId.
        /// </summary>
        /// <param name="objectid">The objectid.</param>
        /// <returns>null or satisfying object .</returns>
        /// <exception cref="UnexpectedErrorException">
        /// When item cannot be identified!
        /// </exception>
        TEntity this[Guid objectid] { get; }

        /// <summary>
        /// Determines whether the collection contains a specific <paramref name="objectId" />.
        /// </summary>
        /// <param name="objectId">The object identifier.</param>
        /// <returns>true if where found otherwise false.</returns>
        /// <exception cref="UnexpectedErrorException">
        /// When item cannot be validated.
        /// </exception>
        bool Contains(Guid objectId);

        /// <summary>
        /// Determines whether the collection contains a specific value by its name.
        /// </summary>
        /// <param name="name">Name of the specified object.</param>
        /// <returns>true if found otherwise false.</returns>
        /// <exception cref="EntityNotFoundException">An entity with dependency object {typeof(TEntity)} not found: {name}</exception>
        bool Contains(string name);

        /// <summary>
        /// Refreshes the object contents from the data store.
        /// </summary>
        /// <param name="enforceRefresh">if set to <c>true</c> [enforce refresh].</param>
        void Refresh(bool enforceRefresh = false);
    }
}
