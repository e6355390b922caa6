/*
 * Exposes a connect result and its error code as read-only data members, as returned by the
 * service's test authentication.
 */
namespace braraVio.PortalConnector.Contracts
{
    using System.Runtime.Serialization;
    using Web.Public;
    using DataConnect.Model;

    public interface IInteractionResult
    {
        [DataMember]
        ServiceConnectResult ConnectResult { get; }

        [DataMember]
        ServiceConnectErrorCode ConnectErrorCode { get; }
    }
}
