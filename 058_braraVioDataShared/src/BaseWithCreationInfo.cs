/*
 * Base entity that records who created it and when, and lazily resolves the creator's user object
 * through a security data facade taken from the component factory. Clone copies these values after
 * the base copy, and the modification, property and title bases build on this class.
 */
namespace braraVio.Data.Shared {
    using System;

    using Newtonsoft.Json;

    using braraVio.Common.ComponentModel;

    using braraVio.Data.Contracts;

    using braraVio.Data.Contracts.Entity;

    using braraVio.Security.Contracts;

    #region Type: BaseWithCreationInfo

    public abstract class BaseWithCreationInfo : DataEntityBase, IDataCreationInfo {
        protected Guid _createdByObjectId;
        [JsonIgnore]
        public virtual Guid CreatedByObjectId { get { return _createdByObjectId; } set { SetPropertyValue(ref _createdByObjectId, value); } }
        protected DateTime _createdOn;
        [JsonIgnore]
        public virtual DateTime CreatedOn { get { return _createdOn; } set { SetPropertyValue(ref _createdOn, value); } }

        private IUser _creator;
        [JsonIgnore]
        public virtual IUser Creator {
            get {
                if (_creator != null) { return _creator; }
                // An empty id skips the lookup. A null facade or a null user leaves _creator null,
                // so the lookup is tried again on the next read. Assigning Creator does not change
                // CreatedByObjectId.
                if (CreatedByObjectId != Guid.Empty) { _creator = SecurityFacade?.GetUser(CreatedByObjectId, false); }
                return _creator;
            }
            set { _creator = value; }
        }

        public override Object Clone() {
            var m = (BaseWithCreationInfo)base.Clone();
            m._createdByObjectId = _createdByObjectId;
            m._createdOn = _createdOn;
            // The creator user object is shared with the clone by reference, not copied.
            m._creator = _creator;
            return m;
        }

        /// <summary>
        /// Without an id, a new random Guid becomes the object id.
        /// </summary>
        protected BaseWithCreationInfo() : this(Guid.NewGuid()) { }
        protected BaseWithCreationInfo(Guid objectId) : base(objectId) { }

        protected ISecurityDataFacade _securityFacade;
        protected virtual ISecurityDataFacade SecurityFacade {
            get {
                // Tries a registered ISecurityDataFacade first, then the facade of an
                // ISecurityContext, then that of an ISharedSecurityContext. A found facade is
                // cached, while a null result is searched for again on every access.
                return _securityFacade ?? (_securityFacade = ComponentFactory.HasService<ISecurityDataFacade>()
                                               ? ComponentFactory.GetService<ISecurityDataFacade>()
                                               : ComponentFactory.HasService<ISecurityContext>() ? ComponentFactory.GetService<ISecurityContext>().SecurityDataFacade :
                                               ComponentFactory.HasService<ISharedSecurityContext>() ? ComponentFactory.GetService<ISharedSecurityContext>().SecurityDataFacade : null
                              );
            }
            set { _securityFacade = value; }
        }
    }

    #endregion
}
