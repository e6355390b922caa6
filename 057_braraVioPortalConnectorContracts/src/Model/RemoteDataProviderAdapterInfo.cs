/*
 * Serializable model implementing IRemoteDataProviderAdapterInfo. Every property has a public
 * setter, including those the interface exposes read-only, so the producer can fill them while
 * consumers typed against the interface see only getters.
 */
namespace braraVio.PortalConnector.Contracts.Model
{
    using System;
    using System.Runtime.Serialization;
    using braraVio.Common.ServiceModel;

    [DataContract]
    public class RemoteDataProviderAdapterInfo : MessageBodyBase<RemoteDataProviderAdapterInfo>
        , IRemoteDataProviderAdapterInfo
    {
        [DataMember]
        public DateTime ConnectedSince { get; set; }

        [DataMember]
        public bool ConnectorIsAlive { get; set; }

        [DataMember]
        public string CurrentCulture { get; set; }

        [DataMember]
        public DateTime LastAccess { get; set; }

        [DataMember]
        public string ProviderVersion { get; set; }

        /// <summary>
        /// ServerVersion is a System.Version, while ProviderVersion is kept as a plain string.
        /// </summary>
        [DataMember]
        public Version ServerVersion { get; set; }

        [DataMember]
        public string Domain { get; set; }

        [DataMember]
        public string UserHostAddress { get; set; }

        [DataMember]
        public string Username { get; set; }

        [DataMember]
        public Guid WebSessionId { get; set; }
    }
}
