/*
 * Defines a session-bound service contract for driving a portal connector. It covers
 * authenticating with a customer number and token, disconnecting, and querying capabilities,
 * domains, pool info and properties. It also registers and unregisters domains and tests, saves,
 * removes and locks org database instances. SessionMode is Required, so every call runs over a
 * session channel. The callback contract lets the service call the client's one-way
 * PropertyChanged.
 */
namespace braraVio.PortalConnector.Contracts
{
    using System.Collections.Generic;
    using System.ServiceModel;
    using Web.Public;
    using DataConnect.Data;
    using DataConnect.Model;
    using Model;

    /// <summary>
    /// ServiceKnownType lets the serializer accept the concrete model classes wherever operations
    /// take or return interfaces such as IServiceProperties, IPortalDomain or IOrgDbInstance.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Required, CallbackContract = typeof(IInteractionServiceCallback))]
    [ServiceKnownType(typeof(ServiceConnectResult))]
    [ServiceKnownType(typeof(ServiceConnectErrorCode))]
    [ServiceKnownType(typeof(DataConnectResult))]
    [ServiceKnownType(typeof(InteractionResult))]
    [ServiceKnownType(typeof(PortalCapabilities))]
    [ServiceKnownType(typeof(PortalDomain))]
    [ServiceKnownType(typeof(Model.ServiceProperties))]
    [ServiceKnownType(typeof(OrgDbInstance))]
    [ServiceKnownType(typeof(InteractionResult))]
    [ServiceKnownType(typeof(SaveServiceConnectResult))]
    public interface IInteractionService
    {
        /// <summary>
        /// Every operation here sets IsTerminating to false, so no call closes the session by
        /// itself.
        /// </summary>
        [OperationContract(IsTerminating = false)]
        IDataConnectResult Authenticate(string kundennummer, string token);

        [OperationContract(IsTerminating = false)]
        IDataConnectResult Disconnect();

        [OperationContract(IsTerminating = false)]
        IPortalCapabilities GetCapabilities();

        [OperationContract(IsTerminating = false)]
        IEnumerable<IPortalDomain> GetDomains();

        [OperationContract(IsTerminating = false)]
        string GetPoolInfo();

        [OperationContract(IsTerminating = false)]
        IServiceProperties GetProperties();

        [OperationContract(IsTerminating = false)]
        bool IsAlive();

        [OperationContract(IsTerminating = false)]
        bool IsPortalAlive();

        [OperationContract(IsTerminating = false)]
        bool IsPortalConnected();

        [OperationContract(IsTerminating = false)]
        IDataConnectResult RegisterDomain(string domain);

        [OperationContract(IsTerminating = false)]
        ServiceConnectErrorCode SetProperties(IServiceProperties properties);

        /// <summary>
        /// Unlike Authenticate, this returns only a connect result and error code through
        /// IInteractionResult.
        /// </summary>
        [OperationContract(IsTerminating = false)]
        IInteractionResult TestAuthenticate(string kundennummer, string token);

        [OperationContract(IsTerminating = false)]
        IEnumerable<IOrgDbInstance> GetOrgDbInstancesCollection();

        [OperationContract(IsTerminating = false)]
        IDataConnectResult UnregisterDomain(string domain);

        [OperationContract(IsTerminating = false)]
        void RegisterForNotifications();

        /// <summary>
        /// Credentials travel as separate arguments because the OrgDbInstance model has no username
        /// or password fields.
        /// </summary>
        [OperationContract(IsTerminating = false)]
        SaveServiceConnectResult TestInstance(IOrgDbInstance instance, string username, string password);

        [OperationContract(IsTerminating = false)]
        ServiceConnectErrorCode RemoveOrgDbInstance(IOrgDbInstance instance);

        [OperationContract(IsTerminating = false)]
        SaveServiceConnectResult SaveOrgDbInstance(IOrgDbInstance instance
            , string username
            , string password);

        /// <summary>
        /// Identifies the instance by its UniqueId alone rather than by passing the whole instance.
        /// </summary>
        [OperationContract(IsTerminating = false)]
        SaveServiceConnectResult LockOrgDbInstance(int uniqueId, bool isLocked);
    }
}
