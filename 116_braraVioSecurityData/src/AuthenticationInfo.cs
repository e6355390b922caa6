/*
 * Holds the audit and identity data of an authentication record: creation and modification times,
 * creator and modifier ids and users, a hash value, an object id and an integer id. Every setter
 * goes through the inherited SetPropertyValue. The creator and modifier are each kept as an id
 * field and a separate User field, and setting one does not change the other.
 */
using braraVio.Common.Diagnostics;
using braraVio.Data.Shared;
using System;
using braraVio.Security.Contracts;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Security.Data
{
    public class AuthenticationInfo : DataEntityBehavior, IAuthenticationInfo
    {
        private DateTime _createdOn;

        public DateTime CreatedOn
        {
            get => _createdOn;
            set
            {
                SetPropertyValue(ref _createdOn, value);
            }
        }

        private Guid _createdByObjectId;

        public Guid CreatedByObjectId
        {
            get => _createdByObjectId; set
            {
                SetPropertyValue(ref _createdByObjectId, value);
            }
        }

        /// <summary>
        /// Reads and writes the same field as CreatorInstance. The setter passes the value through
        /// Guard.ArgumentIsOfType&lt;User&gt;, so the field is only assigned a value that Guard has
        /// accepted as the concrete User type.
        /// </summary>
        public IUser Creator { get => CreatorInstance; set => CreatorInstance = Guard.ArgumentIsOfType<User>(value); }

        private User _creatorInstance;

        public User CreatorInstance
        {
            get => _creatorInstance;
            set
            {
                SetPropertyValue(ref _creatorInstance, value);
            }
        }

        private string _hashValue;

        public string HashValue
        {
            get => _hashValue; set
            {
                SetPropertyValue(ref _hashValue, value);
            }
        }

        /// <summary>
        /// Nullable, unlike CreatedOn, so a record can carry no modification time at all;
        /// ModifiedByObjectId below follows the same pattern.
        /// </summary>
        private DateTime? _modifiedOn;

        public DateTime? ModifiedOn
        {
            get => _modifiedOn;
            set
            {
                SetPropertyValue(ref _modifiedOn, value);
            }
        }

        private Guid? _modifiedByObjectId;

        public Guid? ModifiedByObjectId
        {
            get => _modifiedByObjectId; set
            {
                SetPropertyValue(ref _modifiedByObjectId, value);
            }
        }

        /// <summary>
        /// Same pattern as Creator: the interface view of ModifierInstance, with the setter passing
        /// the value through Guard.ArgumentIsOfType&lt;User&gt;.
        /// </summary>
        public IUser Modifier { get => ModifierInstance; set => ModifierInstance = Guard.ArgumentIsOfType<User>(value); }

        private User _modifierInstance;

        public User ModifierInstance
        {
            get => _modifierInstance;
            set
            {
                SetPropertyValue(ref _modifierInstance, value);
            }
        }

        private Guid _objectId;

        public Guid ObjectId
        {
            get => _objectId;
            set
            {
                SetPropertyValue(ref _objectId, value);
            }
        }

        private int _uniqueId;

        public int UniqueId
        {
            get => _uniqueId;
            set
            {
                SetPropertyValue(ref _uniqueId, value);
            }
        }
    }
}
