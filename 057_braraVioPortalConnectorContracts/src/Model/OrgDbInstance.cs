/*
 * Data-contract implementation of IOrgDbInstance with virtual properties and a copy constructor,
 * used to carry org database instance settings over the service.
 */
namespace braraVio.PortalConnector.Contracts.Model
{
    using System;
    using System.Runtime.Serialization;
    using DataConnect.Data;

    [DataContract]
    public class OrgDbInstance : IOrgDbInstance
    {
        [DataMember]
        public virtual string Name { get; set; }

        [DataMember]
        public virtual string OdbPath { get; set; }

        [DataMember]
        public virtual Guid Oid { get; set; }

        [DataMember]
        public virtual string ServerVersion { get; set; }

        [DataMember]
        public virtual bool IsDisabled { get; set; }

        [DataMember]
        public virtual int UniqueId { get; set; }

        /// <summary>
        /// Leaves every property at its default: null strings, an empty Guid, false and zero.
        /// </summary>
        public OrgDbInstance()
        {
        }

        /// <summary>
        /// Copies all six properties from any IOrgDbInstance, giving a concrete serializable copy;
        /// passing null throws NullReferenceException on the first property read.
        /// </summary>
        public OrgDbInstance(IOrgDbInstance instance)
        {
            IsDisabled = instance.IsDisabled;
            Name = instance.Name;
            OdbPath = instance.OdbPath;
            Oid = instance.Oid;
            ServerVersion = instance.ServerVersion;
            UniqueId = instance.UniqueId;
        }
    }
}
