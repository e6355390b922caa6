/*
 * Adds last-modification tracking on top of creation info: a mapped nullable modifier id, a
 * modification time computed by the store, and an unmapped Modifier property that resolves the id
 * to a user. Unlike Creator, Modifier gets its user from the ISecurityContext service and caches
 * the result in _modifier.
 */
using System;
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
    public abstract class DataEntityWithModificationInfo : DataEntityWithCreationInfo, IDataModificationInfo
    {
        private IUser _modifier;

        #region Constructors

        protected DataEntityWithModificationInfo()
        {
        }

        protected DataEntityWithModificationInfo(Guid objectId)
            : base(objectId)
        {
        }

        #endregion

        #region Implementation of IDataModificationInfo

        /// <summary>
        ///     The ID of the user who modified this entity - last modifier
        /// </summary>
        /// <value>
        ///     The modified by.
        /// </value>
        public virtual Guid? ModifiedBy { get; set; }

        /// <summary>
        ///     The user who last modified this entity
        /// </summary>
        /// <value>
        ///     The modified by.
        /// </value>
        [NotMapped]
        public virtual IUser Modifier
        {
            get
            {
                // The lookup runs only while nothing is cached; once a user is found, later reads
                // return it even if ModifiedBy changes. A failed lookup leaves _modifier null, so
                // the search is retried on the next read.
                if (_modifier == null)
                {
                    if (ModifiedBy.HasValue)
                        _modifier = ComponentFactory.GetService<ISecurityContext>().Users.FirstOrDefault(p =>
                            p.ObjectId == ModifiedBy.Value);
                }

                return _modifier;
            }
            set
            {
                // A null user throws; a valid one updates both the cached user and ModifiedBy
                // together.
                Guard.ArgumentNotNull(value, nameof(value));
                _modifier = value;
                ModifiedBy = value.ObjectId;
            }
        }

        [DatabaseGenerated(DatabaseGeneratedOption.Computed)]
        public virtual DateTime? ModifiedOn { get; set; }

        #endregion
    }
}
