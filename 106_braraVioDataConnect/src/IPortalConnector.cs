using System;
using System.ServiceModel;
using braraVio.DataConnect.Model;
using braraVio.OrgDataFacade.Public.Model;

namespace braraVio.DataConnect
{
   /// <summary>
   /// The Portal Connector Service Contract having the operations/endpoints
   /// to be used for webservices being called from external clients
   ///
   /// </summary>
   [ServiceContract(CallbackContract = typeof(IUserConnectChannel), SessionMode = SessionMode.Required)]
   [ServiceKnownType(typeof(DataConnectResult))]
   [ServiceKnownType(typeof(ConnectorAuthenticationRequest))]
   [ServiceKnownType(typeof(PortalCapabilities))]
   [ServiceKnownType(typeof(ServiceConnectResult))]
   public interface IPortalConnector
   {
      /// <summary>
      /// Authenticate a customer/portal based on the customer number and token.
      /// </summary>
      /// <param name="request">
      /// A since v1.3.3.24 introduced request object holding an authentication request
      /// </param>
      /// <returns>
      /// A <see cref="ServiceConnectResult"/> value indication the result of the authentication.
      /// </returns>
      [OperationContract(IsInitiating = true, IsTerminating = false)]
      IDataConnectResult Authenticate(ConnectorAuthenticationRequest request);

      [OperationContract(IsInitiating = false, IsTerminating = true, IsOneWay = true)]
      void Disconnect(Guid sessionId, string customerId);

      [OperationContract(IsInitiating = false, IsTerminating = false)]
      IDataConnectResult GetProperties(Guid sessionId);
      
      /// <param name="connectorId">
      ///   A <see cref="Guid"/> parameter holding the ID to connector.
      /// </param>
      /// <returns>
      /// Returns TRUE igf the call succeeded else FALSE
      /// </returns>
      [OperationContract(IsInitiating = true)]
      bool IsAlive(Guid connectorId);

      [OperationContract(IsInitiating = false, IsTerminating = false)]
      IDataConnectResult RegisterDomain(Guid sessionId, string domain);
      
      [OperationContract(IsInitiating = true)]
      IDataConnectResult TestAuthenticate(string kundennummer, string token);

      [OperationContract(IsInitiating = false, IsTerminating = false)]
      IDataConnectResult UnregisterDomain(Guid sessionId, string domainName);
   }
}
