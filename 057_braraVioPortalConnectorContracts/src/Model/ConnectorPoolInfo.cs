/*
 * Serializable data contract implementing IConnectorPoolInfo. It gives Count and DomainNames
 * public setters where the interface only requires getters, so a producer can fill them before
 * sending.
 */
namespace braraVio.PortalConnector.Contracts.Model
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using braraVio.Common.ServiceModel;
    using DataConnect.Model;
    using Web.Public;

    [DataContract]
    public class ConnectorPoolInfo : MessageBodyBase<ConnectorPoolInfo>, IConnectorPoolInfo
    {
        [DataMember]
        public Guid ConnectorId { get; set; }

        /// <summary>
        /// Count is set on its own; nothing here ties it to the number of entries in
        /// RegisteredDomains or DomainNames.
        /// </summary>
        [DataMember]
        public int Count { get; set; }

        [DataMember]
        public IEnumerable<IDomainName> DomainNames { get; set; }

        [DataMember]
        public ServiceConnectErrorCode ErrorCode { get; set; }

        [DataMember]
        public ServiceConnectResult Result { get; set; }

        /// <summary>
        /// Has no public setter, so callers add to this list rather than replace it.
        /// </summary>
        [DataMember]
        public ICollection<IConnectorPoolItemInfo> RegisteredDomains { get; private set; } = new List<IConnectorPoolItemInfo>();
    }
}
