/*
 * Declares the WCF contracts through which a portal and a data connector talk. A client opens a
 * session on IRemoteUserConnector with a web session id and gets an IDataConnectResult back. The
 * same duplex channel carries calls the other way, from the service to the client, through the
 * callback contract IRemoteDataProvider, which passes raw Message objects for data access.
 * IUserConnectChannel carries authentication and disconnect calls. The Model namespace holds the
 * result, capability, domain and request shapes that these calls carry, together with the
 * ServiceConnectResult status codes.
 */
using braraVio.DataConnect.Model;
using braraVio.OrgDataFacade.Public;
using braraVio.OrgDataFacade.Public.Model;
using braraVio.Web.Public;
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.Collections.Generic;
using braraVio.DataConnect.Data;
using System.Collections.Concurrent;
using System.Runtime.Serialization;

namespace braraVio.DataConnect
{
    /// <summary>
    /// Serves as the callback side of IRemoteUserConnector, so the service calls these operations
    /// on the connected client. Each data operation takes and returns an untyped Message, which
    /// leaves body encoding and decoding to the implementer rather than to a data contract.
    /// </summary>
    public interface IRemoteDataProvider
    {
        /// <summary>
        /// These properties carry no OperationContract, so WCF does not expose them on the callback
        /// channel. They hold local state about the provider and the web session the callback
        /// serves.
        /// </summary>
        DateTime LastAccess { get; }
        IOrgDataProvider Provider { get; }
        string ProviderVersion { get; }
        Version ServerVersion { get; }
        string Domain { get; set; }
        Guid WebSessionId { get; set; }

        /// <summary>
        /// IsOneWay=false, the WCF default, makes every call here request-reply, so the service
        /// waits for the returned Message or a fault.
        /// </summary>
        [OperationContract(IsOneWay= (false))]
        Message ChangeIndex(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message Delete(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message Disconnect(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetCountries(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetCurrentRelationsResolved(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetDocument(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetDocumentPart(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetIndexesFor(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetList(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetListByPosition(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetListForShortcut(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetListShortcuts(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetNewRecord(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetSingleEntry(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetTablename(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message GetValidator(Message requestMessage);
        /// <summary>
        /// Unlike the other operations, this one returns a plain bool, so a liveness probe needs no
        /// message body.
        /// </summary>
        [OperationContract(IsOneWay= (false))]
        bool IsAlive();
        [OperationContract(IsOneWay= (false))]
        Message PersistedVariable(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message PersistedVariableAsList(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message QuerySearchResult(Message requestMessage);
        [OperationContract(IsOneWay= (false))]
        Message Save(Message requestMessage);
        /// <summary>
        /// SetProvider has no OperationContract and is never sent over the wire. It is how local
        /// code binds the IOrgDataProvider and server version that the properties above report.
        /// </summary>
        void SetProvider(IOrgDataProvider provider, string serverVersion);
    }

    /// <summary>
    /// A local proxy that acts as an IOrgDataProvider and can be disposed. It reaches the remote
    /// side through the RemoteProvider property, which is settable.
    /// </summary>
    public interface IRemoteDataProxy : IOrgDataProvider, System.IDisposable
    {
        IRemoteDataProvider RemoteProvider { get; set; }

        /// <summary>
        /// T must be a reference type that implements IOrgDataWithDocuments. The document is found
        /// by both the entry id and the document id.
        /// </summary>
        System.Threading.Tasks.Task<IOrgDataDocumentInfo> GetDocumentAsync<T>(Guid entryId, Guid docId) where T : class, IOrgDataWithDocuments;
    }

    public interface IRemoteServiceProxy
    {
        IUserConnectChannel CallbackChannel { get; set; }
        Guid ConnectorId { get; set; }
        string CustomerId { get; set; }
    }

    /// <summary>
    /// Because SessionMode.Required is set, the binding must support sessions, and the callback
    /// contract calls for a duplex binding. Calls from one client then share a single service
    /// instance session.
    /// </summary>
    [ServiceContract(CallbackContract=(typeof(IRemoteDataProvider)), SessionMode=(SessionMode.Required))]
    public interface IRemoteUserConnector
    {
        /// <summary>
        /// ServiceKnownType lets the serializer send the concrete DataConnectResult where the
        /// declared return type is the interface IDataConnectResult.
        /// </summary>
        [OperationContract()]
        [ServiceKnownType(typeof(DataConnectResult))]
        IDataConnectResult ConnectUser(Guid webSessionId);
        [OperationContract()]
        void Disconnect(Guid webSessionId);
        [OperationContract()]
        bool IsAlive(Guid webSessionId);
    }

    public interface IServiceObserver
    {
        ConcurrentDictionary<string, IRemoteProviderPoolItem> PortalConnectors { get; }
        IProviderPool ProviderPool { get; set; }
    }

    [ServiceContract()]
    [ServiceKnownType(typeof(IUserConnectResult))]
    [ServiceKnownType(typeof(UserConnectResult))]
    [ServiceKnownType(typeof(ServiceConnectErrorCode))]
    [ServiceKnownType(typeof(ServiceConnectResult))]
    public interface IUserConnectChannel
    {
        [OperationContract(IsOneWay= (false))]
        IUserConnectResult AuthenticateUser(Guid webSessionId, string domain, string datasourceName, string user, string password, string licenseType);
        /// <summary>
        /// Disconnect here has no OperationContract, so it is not part of the IUserConnectChannel
        /// service contract and can only be called on a local implementation.
        /// </summary>
        void Disconnect(Guid webSessionId);
        /// <summary>
        /// As a one-way operation, the caller returns as soon as the message is sent and gets no
        /// result or fault back for the domain.
        /// </summary>
        [OperationContract(IsOneWay= (true))]
        void DisconnectAll(string domain);
        [OperationContract(IsOneWay= (false))]
        bool IsAlive();
    }

    [ServiceKnownType(typeof(ServiceConnectResult))]
    [ServiceKnownType(typeof(ServiceConnectErrorCode))]
    public interface IUserConnectResult
    {
        /// <summary>
        /// ErrorCode is a raw int, while ReasonCode and ResultValue give the typed status.
        /// </summary>
        [DataMember()]
        int ErrorCode { get; set; }
        [DataMember()]
        ServiceConnectErrorCode ReasonCode { get; set; }
        [DataMember()]
        ServiceConnectResult ResultValue { get; set; }
    }
}

namespace braraVio.DataConnect.Model
{
    [ServiceKnownType(typeof(PortalCapabilities))]
    [ServiceKnownType(typeof(PortalDomain))]
    [ServiceKnownType(typeof(ServiceConnectResult))]
    [ServiceKnownType(typeof(ServiceConnectErrorCode))]
    public interface IDataConnectResult
    {
        [DataMember()]
        IPortalCapabilities Capabilities { get; set; }
        [DataMember()]
        DateTime ConnectedSince { get; }
        [DataMember()]
        string CurrentCultureName { get; }
        [DataMember()]
        Guid ConnectorId { get; set; }
        [DataMember()]
        IEnumerable<IPortalDomain> Domains { get; set; }
        [DataMember()]
        string HostAddress { get; }
        [DataMember()]
        ServiceConnectErrorCode ReasonCode { get; set; }
        [DataMember()]
        ServiceConnectResult ResultValue { get; set; }
    }

    public interface IPortalCapabilities
    {
        /// <summary>
        /// Channel counts and quota figures travel together, and QuotaSince marks the start of the
        /// quota period that the leased and used values cover.
        /// </summary>
        [DataMember()]
        int ChannelsLeased { get; set; }
        [DataMember()]
        int ChannelsNotExpired { get; set; }
        [DataMember()]
        int ChannelsUsed { get; set; }
        [DataMember()]
        DateTime QuotaSince { get; set; }
        [DataMember()]
        long QuotaLeased { get; set; }
        [DataMember()]
        long QuotaUsed { get; set; }
    }

    public interface IPortalDomain
    {
        [DataMember()]
        string DomainName { get; }
        [DataMember()]
        DateTime Expires { get; set; }
        [DataMember()]
        bool IsEnabled { get; set; }
    }

    /// <summary>
    /// A change-index request can be sent either as bytes or as JSON, so one request object can
    /// back both transports.
    /// </summary>
    public interface IRemoteChangeIndexRequest
    {
        int Count { get; set; }
        IEnumerable<string> Fieldnames { get; set; }
        string Index { get; set; }
        int Limit { get; set; }
        string Oid { get; set; }
        string Typename { get; set; }

        byte[] ToBinaryArray();
        string ToJson();
    }

    /// <summary>
    /// Joins a pool item with heartbeat observation and disposal. Adapters are kept in two maps
    /// keyed by Guid, one for pending and one for active, and ServiceCallback holds the channel
    /// used to reach the service.
    /// </summary>
    public interface IRemoteProviderPoolItem : IProviderPoolItem, System.IDisposable, braraVio.Common.ServiceModel.ComponentModel.IHeartbeatObservable
    {
        IDictionary<Guid, IProviderAdapter> ActiveAdapters { get; }
        IDictionary<Guid, IProviderAdapter> PendingAdapters { get; }
        Guid ServiceId { get; }
        IUserConnectChannel ServiceCallback { get; set; }
    }

    public interface IRemoteTypeValidatorRequest
    {
        string Culture { get; }
        IEnumerable<string> Fieldnames { get; }
        string Typename { get; }
        string Version { get; }

        byte[] ToBinaryArray();
        string ToJson();
    }

    public interface ISaveServiceConnectResult
    {
        ServiceConnectErrorCode ErrorCode { get; set; }
        IOrgDbInstance Instance { get; set; }
    }

    public interface IWebSessionInfo
    {
        DateTime ConnectedSince { get; }
        string CurrentCultureName { get; set; }
        string UserHostAddress { get; }
    }

    /// <summary>
    /// Name="ConnectResult" sets the contract name on the wire to ConnectResult instead of the CLR
    /// name.
    /// </summary>
    [DataContract(Name="ConnectResult")]
    public enum ServiceConnectResult
    {
        /// <summary>
        /// Only members marked EnumMember are part of the data contract, so the eight values from
        /// Success (0) to INCOMPATIBLE_VERSIONS (7) are the only ones serialized.
        /// </summary>
        [EnumMember()]
        Success = (0),
        [EnumMember()]
        Failed = (1),
        [EnumMember()]
        Denied = (2),
        [EnumMember()]
        Expired = (3),
        [EnumMember()]
        QuotaExceeded = (4),
        [EnumMember()]
        Timeout = (5),
        /// <summary>
        /// The request could not be made now (the connection is lost); it is to be sent again.
        /// </summary>
        [EnumMember()]
        Retry = (6),
        /// <summary>
        /// The connector's and the portal's contract versions do not fit together.
        /// </summary>
        [EnumMember()]
        INCOMPATIBLE_VERSIONS = (7),
        /// <summary>
        /// The members from here down are aliases with no values of their own. For example, OK and
        /// eSuccessful both equal Success (0), and InternalError and NoService both equal Failed
        /// (1), so comparisons by value cannot tell an alias from its target.
        /// </summary>
        eSuccessful = Success,
        OK = Success,
        eFailed = Failed,
        InternalError = Failed,
        NoService = Failed,
        /// <summary>
        /// TOKEN_DENIED equals Denied (2), and RESEND equals Retry (6). A receiver therefore sees
        /// the EnumMember name, not the alias that was used in code.
        /// </summary>
        TOKEN_DENIED = Denied,
        RESEND = Retry,
    }
}
