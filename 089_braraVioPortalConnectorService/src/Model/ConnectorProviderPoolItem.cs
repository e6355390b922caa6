using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.DataConnect;
using braraVio.DataConnect.Model;
using braraVio.OrgDataFacade.Public;
using braraVio.PortalConnector.Service.Data;
using braraVio.Web.Public;

namespace braraVio.PortalConnector.Service.Model
{
    /// <summary>
    /// Serves one domain: checks logins against a configured data source and keeps one adapter per
    /// web session while the portal channel stays open.
    /// </summary>
    public class ConnectorProviderPoolItem : IConnectorProviderPoolItem, IDisposable
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(ConnectorProviderPoolItem));
        private ConcurrentDictionary<Guid, RemoteDataProviderAdapter> _activeAdapters;
        private bool _isDisposed;

        #region Constructor

        public ConnectorProviderPoolItem(IConnectorProviderPool pool, ILifetimeScope scope)
        {
            Pool = pool;
            // Each item has its own child scope, so disposing the item releases everything it
            // resolved.
            Scope = scope.BeginLifetimeScope();
        }
        #endregion


        #region Properties

        /// <summary>
        /// The dictionary is created on first use; the close and dispose paths check the field so
        /// they never create it.
        /// </summary>
        public IDictionary<Guid, RemoteDataProviderAdapter> ActiveAdapters => LazyInitializer.EnsureInitialized(ref _activeAdapters);

        public string Domain { get; set; }

        public IConnectorProviderPool Pool { get; set; }

        #endregion Properties

        #region IConnectorProviderPoolItem - Methods
        public IUserConnectResult Authenticate(Guid webSessionId, string datasourceName, string username, string password, string licenseType)
        {
            // Only username and data source are required; password and license type may be null.
            Guard.ArgumentNotNull(username, "user");
            Guard.ArgumentNotNull(datasourceName, "datasourceName");

            _logger.Debug("Authenticating user '{0}' against data source '{1}'.", username, datasourceName);

            IOrgDataProvider portalOdbProvider = null;
            RemoteDataProviderAdapter adapter = null;

            try
            {
                // The local portal base directory is a *mandatory* argument for the ODM provider. During
                // runtime registrys keys are changed (e.g. ODBfrontend by Portal-RPC) and wrong directory
                // base direcotory may be provided, if the the underlying 'Orderbase.Properties' file is
                // not adjusted for the Portal Connector (using a different registry hive).
                // The path and server version of the data source are therefore read from the local
                // configuration and the ODB provider is initialized accordingly.
                string odbPath;
                string odbVersion;

                using (var context = Scope.Resolve<ConnectorDataContext>())
                {
                    // The data source name is matched case-insensitively against the configured
                    // instances.
                    var instance = context.OdbInstances.FirstOrDefault(p => p.Name.Equals(datasourceName, StringComparison.InvariantCultureIgnoreCase));                  
                    if (instance == null)
                    {
                        _logger.Warn("INVALID provider '{0}' in domain '{1}' requested for user '{2}'.", datasourceName, Domain, username);
                        return new UserConnectResult { ResultValue = ServiceConnectResult.eFailed, ReasonCode = ServiceConnectErrorCode.eDataSourceNotFound };
                    }

                    odbPath = instance.OdbPath;
                    odbVersion = instance.ServerVersion;
                }

                // Create the ODB provider singleton using the given Orderbase
                portalOdbProvider = Scope.Resolve<IOrgDataProvider>(new NamedParameter("odbPath", odbPath), new NamedParameter("container", Scope.BeginLifetimeScope()));

                // Any exception from Open is reported as an invalid password, with no error code.
                try
                {
                    // A call to Open() also identifies the current version of the Productbase. We 
                    // need to fetch the current version instantly to understand present capabilities
                    // of the underlying database.
                    var connectError = portalOdbProvider.Open(username, password, licenseType);
                    // Open returns 0 on success; any other value is passed back to the caller as
                    // ErrorCode.
                    if (connectError != 0)
                    {
                        portalOdbProvider.Dispose();
                        return new UserConnectResult { ResultValue = ServiceConnectResult.eFailed, ReasonCode = ServiceConnectErrorCode.ePasswordInvalid, ErrorCode = connectError };
                    }
                }
                catch (Exception)
                {
                    return new UserConnectResult { ResultValue = ServiceConnectResult.eFailed, ReasonCode = ServiceConnectErrorCode.ePasswordInvalid };
                }

                // Create the remote provider using the current ODB connection
                var remoteProvider = Scope.Resolve<IRemoteDataProvider>(new NamedParameter("odbPath", odbPath), new NamedParameter("container", Scope.BeginLifetimeScope()));
                remoteProvider.SetProvider(portalOdbProvider, odbVersion);
                remoteProvider.Domain = Domain;
                remoteProvider.WebSessionId = webSessionId;

                // Instantiate the remote adapter for this session (updated in method Dispose(bool))
                adapter = Scope.Resolve<RemoteDataProviderAdapter>();
                adapter.DataSourceName = datasourceName;    // LOCAL PORTAL CONNECTOR TERM
                adapter.LicenseType = licenseType;
                adapter.RemoteProvider = remoteProvider;
                adapter.Username = username;
                adapter.WebSessionId = webSessionId;

                // Create a new communication channel using the given provider as singleton for duplex communication
                var connector = Scope.Resolve<DuplexChannelFactory<IRemoteUserConnector>>().CreateChannel(new InstanceContext(remoteProvider));

                ((ICommunicationObject)connector).Closed += (sender, args) => 
                { 
                    DisposeOnCloseOrFaulted(sender, new UserConnectorEventArgs(CommunicationState.Closed, webSessionId)); 
                };

                ((ICommunicationObject)connector).Faulted += (sender, args) => 
                { 
                    DisposeOnCloseOrFaulted(sender, new UserConnectorEventArgs(CommunicationState.Faulted, webSessionId)); 
                };

                // The channel is set on the adapter before ConnectUser, so disposing the adapter
                // also covers a failed connect.
                adapter.Connector = connector;

                _logger.Debug("Sending request to connect the user...");
                // A session is tracked only after the portal accepts it; on any other result the
                // adapter is disposed and the portal's result and reason are returned.
                var connectUserResponse = adapter.Connector.ConnectUser(webSessionId);
                if (connectUserResponse.ResultValue == ServiceConnectResult.eSuccessful)
                {
                    adapter.ConnectedSince = connectUserResponse.ConnectedSince;
                    adapter.CurrentCulture = connectUserResponse.CurrentCultureName;
                    adapter.UserHostAddress = connectUserResponse.HostAddress;

                    // Begin tracking this user
                    ActiveAdapters.Add(webSessionId, adapter);

                    NotifyPortalConnectorManager("ActiveAdapters,PoolInfo");

                    // Success
                    return new UserConnectResult { ResultValue = ServiceConnectResult.eSuccessful };                    
                }

                // Failure
                adapter.Dispose();

                _logger.Warn("FAILED sending the ConnectUser request to the portal (result={0}, code={1})", connectUserResponse.ResultValue, connectUserResponse.ReasonCode);
                return new UserConnectResult { ResultValue = connectUserResponse.ResultValue, ReasonCode = connectUserResponse.ReasonCode };
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED authentication for {0}", webSessionId);

                // Clean up
                try
                {
                    // Remove the adapter from the collection if it is already added
                    if (ActiveAdapters.Remove(webSessionId))
                    {
                        NotifyPortalConnectorManager("ActiveAdapters");
                    }

                    // Dispose the adapter
                    adapter?.Dispose();

                    // Dispose the ODB provider connection
                    portalOdbProvider?.Dispose();
                }
                catch (Exception ex2)
                {
                    _logger.Error(ex2, "Exception caught in 'catch' block!");
                }

                // Rethrow the exception to signal a failure to the caller
                throw;
            }
        }

        /// <summary>
        /// Runs from the channel's Closed or Faulted event; the WebSessionId selects which adapter
        /// to drop.
        /// </summary>
        private void DisposeOnCloseOrFaulted(object sender, UserConnectorEventArgs args)
        {
            _logger.Info($"User Connector {args.State}!");

            // An unknown or already removed session is ignored, so a Faulted event followed by
            // Closed disposes the adapter only once.
            // The entry is removed before disposal, so code running during disposal no longer
            // finds it.
            if (_activeAdapters == null || !_activeAdapters.TryRemove(args.WebSessionId, out var adapter))
            {
                return;
            }

            _logger.Debug("Disposing adaper for webSessionId '{0}'...", args.WebSessionId);
            adapter.Dispose();
            _logger.Debug("Finished disposing the adaper...");

            NotifyPortalConnectorManager("ActiveAdapters,PoolInfo");
        }

        private void NotifyPortalConnectorManager(string properties)
        {
            // Begin notification of changes on portal connector service 
            Task.Run(() =>  PortalConnectorService.IoCContainer.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged(properties));
        }

        #endregion IConnectorProviderPoolItem - Methods

        #region IDisposable Members

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (_isDisposed)
            {
                return;
            }

            if (disposing)
            {
                _logger.Debug("Dispose started...");
                if (_activeAdapters != null)
                {
                    // A copy is taken before the loop, so disposing an adapter cannot break the
                    // enumeration.
                    foreach (var adapter in _activeAdapters.Select(a => a.Value).ToArray())
                    {
                        // Logout from portal
                        adapter.Dispose();
                    }

                    _activeAdapters.Clear();
                }

                // Clear scope
                Scope.Dispose();

                _logger.Debug("Dispose finished!");
            }

            _isDisposed = true;
        }

        #endregion IDisposable Members

        #region Properties
        /// <summary>
        /// Gets the lifetime scope associated with this instance of the connector proxy
        /// </summary>
        private ILifetimeScope Scope { get; }
        #endregion Properties
    }

    /// <summary>
    /// Carries the channel state and web session of a connector channel that closed or faulted.
    /// </summary>
    public class UserConnectorEventArgs : EventArgs
    {
        public CommunicationState State { get; set; }
        public Guid WebSessionId { get; set; }

        public UserConnectorEventArgs(CommunicationState state, Guid webSessionId)
        {
            State = state;
            WebSessionId = webSessionId;
        }
    }
}
