/*
 * Plain settable implementation of IInteractionResult that pairs a connect result with its error
 * code.
 */
namespace braraVio.PortalConnector.Contracts.Model
{
    using Web.Public;
    using DataConnect.Model;

    public class InteractionResult : IInteractionResult
    {
        public ServiceConnectResult ConnectResult { get; set; }

        public ServiceConnectErrorCode ConnectErrorCode { get; set; }
    }
}
