using braraVio.DataConnect;
using System;
using System.Collections.Generic;

namespace braraVio.PortalConnector.Service.Model
{
    /// <summary>
    /// Pool of domain ports, each holding the active web sessions for that domain.
    /// </summary>
    public interface IConnectorProviderPool : IDisposable
    {
        /// <summary>
        /// Gets the ID of the connector related to the respective pool.
        /// </summary>
        Guid ConnectorId { get; set; }

        /// <summary>
        /// Gets the list of domain ports contained by the connector.
        /// </summary>
        IEnumerable<string> DomainNames { get; }

        /// <summary>
        /// Gets the pool itself. The items returned by this property may change over time.
        /// </summary>
        ICollection<IConnectorProviderPoolItem> RegisteredDomains { get; }

        /// <summary>
        /// Adds and returns a domain port instance to this pool, or returns existing instance from this
        /// pool if a domain with the specified name is already registered.
        /// </summary>
        /// <param name="domain">The name of the domain port the returned instance should be associated with.</param>
        /// <returns>The pool item. <see langword="null"/>, if a registered domain with <paramref name="domain"/>
        /// could not be found and none could be created.</returns>
        IConnectorProviderPoolItem Add(string domain);

        /// <summary>
        /// Clears the list of providers currently contained by the pool. This does NOT dispose
        /// those items.
        /// </summary>
        void Clear();

        /// <summary>
        /// Gets whether the pool contains a provider itemfor thespecified <paramref name="domain"/>.
        /// </summary>
        /// <param name="domain">The name of the domain port.</param>
        bool ContainsDomain(string domain);

        /// <summary>
        /// Gets the domain port with the specified domain name, or <see langword="null"/> if this pool has no registered
        /// domain port with the name specified.
        /// </summary>
        /// <param name="domain">The name of the domain port to be returned.</param>
        IConnectorProviderPoolItem Get(string domain);

        /// <summary>
        /// Removes the connector provider for the specified <paramref name="domain"/>. This also
        /// disposes the instance associated with the <paramref name="domain"/> name.
        /// </summary>
        /// <param name="domain">The domain of the provider instance to be removed.</param>
        /// <returns><see langword="true"/> when an instance with name <paramref name="domain"/> was found.
        /// <see langword="false"/>, otherwise</returns>
        bool Remove(string domain);
    }

    public interface IConnectorProviderPoolItem : IDisposable
    {
        /// <summary>
        /// Gets the adapters of the active web sessions, keyed by web session ID.
        /// </summary>
        IDictionary<Guid, RemoteDataProviderAdapter> ActiveAdapters { get; }

        /// <summary>
        /// Gets or sets the name of the provider associated with this pool item.
        /// </summary>
        string Domain { get; set; }

        /// <summary>
        /// Gets the pool this item has been registered in.
        /// </summary>
        IConnectorProviderPool Pool { get; }

        /// <summary>
        /// Authenticates a user against the data provider.
        /// </summary>
        /// <param name="datasourceName">The database name the user wishes to log in to.</param>
        /// <param name="username">The username to be used to log in.</param>
        /// <param name="password">The user's password.</param>
        /// <param name="licenseType">The type of license requested for this user.</param>
        /// <returns>The authentication result with the provider data for the session associated with this authentain process.</returns>
        IUserConnectResult Authenticate(Guid webSessionId, string datasourceName, string username, string password, string licenseType);
    }
}
