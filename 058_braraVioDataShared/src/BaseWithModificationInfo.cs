/*
 * Adds who last modified the entity and when on top of the creation info, with the same lazy,
 * cached user lookup and the same extra copy step in Clone. Both values are nullable and stay null
 * until they are set.
 */
namespace braraVio.Data.Shared {
    using System;

    using Newtonsoft.Json;

    using braraVio.Data.Contracts.Entity;

    #region Type: BaseWithModificationInfo

    public abstract class BaseWithModificationInfo : BaseWithCreationInfo, IDataModificationInfo {
        protected Guid? _modifiedByObjectId;
        [JsonIgnore]
        public virtual Guid? ModifiedByObjectId { get { return _modifiedByObjectId; } set { SetPropertyValue(ref _modifiedByObjectId, value); } }
        protected DateTime? _modifiedOn;
        [JsonIgnore]
        public virtual DateTime? ModifiedOn { get { return _modifiedOn; } set { SetPropertyValue(ref _modifiedOn, value); } }
        protected IUser _modifier;
        [JsonIgnore]
        public virtual IUser Modifier {
            get {
                if (_modifier != null) { return _modifier; }
                // A null or empty id leaves Modifier null. This lookup passes true where the
                // Creator lookup passes false, and a null result is retried on the next read.
                if (_modifiedByObjectId != null && _modifiedByObjectId != Guid.Empty) { _modifier = SecurityFacade?.GetUser(_modifiedByObjectId.Value, true); }
                return _modifier;
            }
            set { SetPropertyValue(ref _modifier, value); }
        }

        public override Object Clone() {
            var m = (BaseWithModificationInfo)base.Clone();
            m._modifiedByObjectId = _modifiedByObjectId;
            m._modifiedOn = _modifiedOn;
            // The modifier user object is shared with the clone by reference.
            m._modifier = _modifier;
            return m;
        }
        protected BaseWithModificationInfo() : this(Guid.NewGuid()) { }
        protected BaseWithModificationInfo(Guid objectId) : base(objectId) { }
    }

    #endregion
}
