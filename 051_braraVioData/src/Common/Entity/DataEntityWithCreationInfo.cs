/*
 * Adds creation tracking to the base entity: a mapped nullable creator id, a creation timestamp
 * computed by the store, and an unmapped Creator property that turns that id into a user. Setting
 * Creator keeps the user object and copies its ObjectId into CreatedBy. Reading Creator prefers
 * the held user and otherwise looks the id up in SecurityInstance.Users.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Security.Contracts;
using Newtonsoft.Json;
using braraVio.Metadata.Contracts;
using log4net;

namespace braraVio.Data.Common.Entity
{
    public abstract class DataEntityWithCreationInfo : DataEntity, IDataCreationInfo
    {
        #region Constructors

        protected DataEntityWithCreationInfo()
        {
        }

        protected DataEntityWithCreationInfo(Guid objectId)
            : base(objectId)
        {
        }

        #endregion

        private IUser _creator;

        #region Implementation of IDataCreationInfo

        /// <summary>
        ///     User who created this entity
        /// </summary>
        /// <value>
        ///     The created by.
        /// </value>
        [NotMapped]
        public virtual IUser Creator
        {
            get
            {
                var user = _creator;
                // The looked-up user is not stored back into _creator, so each read without a set
                // user repeats the search; the result is null when CreatedBy has no value or no
                // user matches.
                return user ?? (CreatedBy.HasValue ? GetUserFromContext(CreatedBy.Value) : null);
            }
            set
            {
                Guard.ArgumentNotNull(value, nameof(value));
                // A held user wins on later reads even if CreatedBy is changed directly
                // afterwards.
                _creator = value;
                CreatedBy = value.ObjectId;
            }
        }

        public virtual Guid? CreatedBy { get; set; }

        /// <summary>
        ///     Date the entity was created
        /// </summary>
        /// <value>
        ///     The created on.
        /// </value>
        [DatabaseGenerated(DatabaseGeneratedOption.Computed)]
        [Required]
        public virtual DateTime CreatedOn { get; set; }

        private IUser GetUserFromContext(Guid userObjectId) =>
            SecurityInstance.Users.FirstOrDefault(p => p.ObjectId == userObjectId);

        #endregion
    }
}
