using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace braraVio.Data.Entity.Contracts
{
    /// <summary>
    ///     Backing store for serializing entities.
    /// </summary>
    public interface IOrgDataEntity : INotifyPropertyChanged
    {
        /// <summary>
        ///     true if an entity has pending changes otherwise false.
        /// </summary>
        bool IsDirty { get; }

        /// <summary>
        /// The name of the object instance (must be unique in an empty-trimmed-string comparison).
        /// </summary>
        string Name { get; set; }

        /// <summary>
        /// Gets or sets the entity identifier (read only, is generated automatically) with no duplicates for separate
        /// entities in the same services host.
        /// </summary>
        Guid ObjectId { get; }

        /// <summary>
        /// Gets or sets the unique identifier (read only, is generated automatically) without duplicates.
        /// </summary>
        int UniqueId { get; }


        /// <summary>
        /// Gets the items containing a references to this <see cref="IOrgDataEntity" />
        /// </summary>
        IEnumerable<IAccessVector> ReferencingAccessors { get; }

        /// <summary>
        /// Clears the access.
        /// </summary>
        /// <param name="actor">The actor.</param>
        /// <param name="permission">The permission.</param>
        void ClearAccess(IOrgDataEntity actor, PolicyAccessMode permission);

        /// <summary>
        /// Denies the access.
        /// </summary>
        /// <param name="actor">The actor.</param>
        /// <param name="permission">The permissions to deny.</param>
        void DenyAccess(IOrgDataEntity actor, PolicyAccessMode permission);

        /// <summary>
        /// Grants the access.
        /// </summary>
        /// <param name="actor">The actor.</param>
        /// <param name="permission">The permissions to grant.</param>
        void GrantAccess(IOrgDataEntity actor, PolicyAccessMode permission);

        /// <summary>
        ///    Resets the entity to default values and discards all pending changes.
        /// </summary>
        void ResetToDefault();
    }
}
