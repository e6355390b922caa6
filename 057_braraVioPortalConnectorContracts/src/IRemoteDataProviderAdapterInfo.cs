/*
 * Describes one connected remote data provider adapter: when it connected and was last accessed,
 * whether it is alive, its culture and versions, its host address, user, domain and web session
 * id.
 */
namespace braraVio.PortalConnector.Contracts
{
    using System;

    public interface IRemoteDataProviderAdapterInfo
    {
        DateTime ConnectedSince { get; }
        bool ConnectorIsAlive { get; }
        string CurrentCulture { get; }
        DateTime LastAccess { get; }
        string ProviderVersion { get; }
        Version ServerVersion { get; }
        string Domain { get; set; }
        string UserHostAddress { get; }

        string Username { get; set; }

        Guid WebSessionId { get; set; }
    }
}
