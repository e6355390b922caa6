using System.Collections.Generic;
using System.Collections.Specialized;
using braraVio.Data.Public;

namespace braraVio.Data.Entity.Contracts
{
    /// <summary>
    ///     Generic base dependency, inherits basic Collection functionality.
    /// </summary>
    /// <typeparam name="TEntity">downcastable data entity.</typeparam>
    public interface IDataCollectionBase<TEntity> : IReadOnlyDataCollection<TEntity>, ICollection<TEntity>,
        INotifyCollectionChanged where TEntity : class
    {
        /// <summary>
        /// Create returns an instance that already has pending changes, so this flag is true after
        /// Create, until the next save.
        /// </summary>
        bool HasPendingChanges { get; }

        /// <summary>
        /// Creates an instance of the type managed by this collection.
        ///  Should the type support a naming concept this value may be set as a
        ///  constructor parameter value.
        /// </summary>
        /// <param name="name">Name (optional)</param>
        /// <returns>A new instance with pending collection changes.</returns>
        TEntity Create(string name);
    }
}
