#region START_OF_FILE

#region USING LIST

using System.Collections.Generic;
using System.Data.Entity;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Public.Model;

#endregion

namespace braraVio.Data.Common.Collections
{
    /// <summary>
    /// Implementation of the <see cref="T:braraVio.Metadata.Public.Model.IOwnedCollection`2" /> Interface.
    /// </summary>
    /// <typeparam name="TOwner">Type of the owning entity.</typeparam>
    /// <typeparam name="TElement">Type of the owned elements.</typeparam>
    /// <typeparam name="TContext">Type of the <see cref="T:System.Data.Entity.DbContext"/> the entity uses.</typeparam>
    public abstract class OwnedCollection<TOwner, TElement, TContext> : EntityCollectionBase<TElement, TContext>, IOwnedCollection<TOwner, TElement> 
        where TOwner : class, IDataEntityBase 
        where TElement : class, IDataEntityBase
        where TContext: DbContext
    {
        /// <summary>
        /// Gets or sets the <see cref="TElement" />'s Ownede elements.
        /// </summary>
        public ICollection<TElement> OwnedElements
        {
            get;
            set;
        }

        /// <summary>
        /// Gets the <see cref="TOwner" /> object where this object belongs to.
        /// </summary>
        public TOwner Owner
        {
            get;
        }

        /// <summary>
        /// Creates a new instance of <see cref="OwnedCollection{TOwner,TElement,TContext}" />.
        /// </summary>
        /// <param name="owner">Null is not allowed.</param>
        protected OwnedCollection(TOwner owner)
        {
            // The owner is set only here; the property has no setter, so it cannot change after
            // construction.
            Owner = owner;
        }
    }
}

#endregion
