/*
 * Serializable settings object whose AuthToken, CustomerId and IsConnectOnStart setters also OR
 * the matching ServiceProperty flag into ActiveProperties. A receiver can then tell which settings
 * were assigned. Flags are only ever added by these setters; clearing one requires assigning
 * ActiveProperties directly.
 */
namespace braraVio.PortalConnector.Contracts.Model
{
    using System;
    using System.Runtime.Serialization;
    using Web.Public;
    using DataConnect.Model;

    [DataContract]
    [KnownType(typeof(ServiceProperty))]
    [KnownType(typeof(ServiceConnectResult))]    
    [KnownType(typeof(ServiceConnectErrorCode))]
    public class ServiceProperties : IServiceProperties
    {
        private string _authToken;

        private string _customerId;

        private bool _isConnectOnStart;
        [DataMember]
        public ServiceProperty ActiveProperties { get; set; }

        [DataMember]
        public string AuthToken
        {
            get => _authToken;
            set
            {
                _authToken = value;
                // The flag is set even when the value is null or unchanged; setting AuthToken
                // twice still leaves the AuthToken bit, value 1.
                ActiveProperties |= ServiceProperty.AuthToken;
            }
        }

        [DataMember]
        public DateTime ConnectedSince { get; set; }

        [DataMember]
        public string CustomerId
        {
            get => _customerId;
            set
            {
                _customerId = value;
                ActiveProperties |= ServiceProperty.CustomerId;
            }
        }

        [DataMember]
        public ServiceConnectErrorCode ErrorCode { get; set; }

        [DataMember]
        public bool IsConnectOnStart
        {
            get => _isConnectOnStart;
            set
            {
                _isConnectOnStart = value;
                // For example, setting CustomerId and then IsConnectOnStart gives ActiveProperties
                // 0x0002 | 0x0004 = 6.
                ActiveProperties |= ServiceProperty.IsConnectOnStart;
            }
        }

        [DataMember]
        public bool IsPortalConnected { get; set; }

        [DataMember]
        public ServiceConnectResult Result { get; set; }

        public override string ToString()
        {
            // Formats ConnectedSince with the sortable "s" pattern; ErrorCode, Result and the
            // flags are not included.
            return $"ServiceProperties [authToken={AuthToken}|customerId={CustomerId}|connectedSince={ConnectedSince:s}";
        }
    }
}
