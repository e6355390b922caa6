/*
 * Carries the connector service's settings and state: auth token, customer id, connect-on-start
 * flag, connection status and time, and the last result with its error code.
 */
namespace braraVio.PortalConnector.Contracts
{
    using System;
    using System.ServiceModel;
    using Web.Public;
    using DataConnect.Model;

    [ServiceKnownType(typeof(ServiceProperty))]
    [ServiceKnownType(typeof(ServiceConnectResult))]
    [ServiceKnownType(typeof(ServiceConnectErrorCode))]
    public interface IServiceProperties
    {
        /// <summary>
        /// A ServiceProperty flags value; in the ServiceProperties model each flagged setter ORs
        /// its bit in, recording which settings were assigned.
        /// </summary>
        ServiceProperty ActiveProperties { get; }
        string AuthToken { get; set; }
        DateTime ConnectedSince { get; }
        string CustomerId { get; set; }

        ServiceConnectErrorCode ErrorCode { get; set; }

        bool IsConnectOnStart { get; set; }

        bool IsPortalConnected { get; }

        ServiceConnectResult Result { get; set; }
    }
}
