/*
 * Client-side contract the interaction service calls one-way, passing the name of a changed
 * property.
 */
namespace braraVio.PortalConnector.Contracts
{
    using System.ServiceModel;

    public interface IInteractionServiceCallback
    {
        [OperationContract(IsOneWay = true)]
        void PropertyChanged(string property);
    }
}
