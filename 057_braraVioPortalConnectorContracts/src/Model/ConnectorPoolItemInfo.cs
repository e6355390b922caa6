/*
 * Serializable model for one domain entry in a connector pool, holding the domain, the parent
 * connector id, a reference back to the pool, and its active adapters.
 */
namespace braraVio.PortalConnector.Contracts.Model
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using braraVio.Common.ServiceModel;

    [DataContract]
    public class ConnectorPoolItemInfo : MessageBodyBase<ConnectorPoolItemInfo>, IConnectorPoolItemInfo
    {
        /// <summary>
        /// Publicly get-only and starts empty; entries are added, never replaced as a whole.
        /// </summary>
        [DataMember]
        public IDictionary<Guid, IRemoteDataProviderAdapterInfo> ActiveAdapters { get; private set; } = new Dictionary<Guid, IRemoteDataProviderAdapterInfo>();

        [DataMember]
        public Guid ParentConnectorId { get; set; }

        [DataMember]
        public string Domain { get; set; }

        /// <summary>
        /// Pool and ParentConnectorId are set separately; nothing here keeps ParentConnectorId
        /// equal to Pool.ConnectorId.
        /// </summary>
        [DataMember]
        public IConnectorPoolInfo Pool { get; set; }
    }
}
