using log4net;
using braraVio.DataConnect;
using braraVio.Common.Diagnostics;
using System;
using System.ServiceModel;
using System.Threading.Tasks;
using braraVio.Common.Interop;

namespace braraVio.PortalConnector.Service.Model
{
    /// <summary>
    /// Holds one web session's link to a remote data provider and to the portal connector;
    /// disposing it releases the provider and closes the portal channel.
    /// </summary>
    public class RemoteDataProviderAdapter : IDisposable
    {
        #region Fields

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(RemoteDataProviderAdapter));

        private bool _isDisposed = false;
        private IRemoteDataProvider _remoteProvider = null;

        #endregion // Fields

        public DateTime ConnectedSince { get; set; }
        public IRemoteUserConnector Connector { get; set; }
        public DateTime CreatedOn { get; private set; }
        public string CurrentCulture { get; set; }
        public string DataSourceName { get; set; }
        /// <summary>
        /// Reads through to the provider, so it reports DateTime.MinValue until a provider is
        /// assigned or after it is set to null.
        /// </summary>
        public DateTime LastAccess { get { return _remoteProvider?.LastAccess ?? DateTime.MinValue; } }
        public string LicenseType { get; set; }

        /// <summary>
        /// Gets the remote data provider or sets it. When <paramref name="value"/> is not <see langword="null"/>, this also automatically sets the
        /// <see cref="ProviderVersion"/> and <see cref="ServerVersion"/> properties, by querying the respective properties of the data provider.
        /// </summary>
        public IRemoteDataProvider RemoteProvider
        {
            get
            {
                return _remoteProvider;
            }
            set
            {
                _remoteProvider = value;

                if (_remoteProvider != null)
                {
                    ProviderVersion = _remoteProvider.ProviderVersion;
                    ServerVersion = _remoteProvider.ServerVersion;
                }
                else
                {
                    // Placeholder values so the version properties are never null once
                    // RemoteProvider has been assigned, even to null.
                    ProviderVersion = "???";
                    ServerVersion = Version.Parse("0.0.0.0");
                }
            }
        }

        /// <summary>
        /// Gets the version string of the remote data provider. This property is set during initialization when the <see cref="RemoteProvider"/>
        /// property is assigned a new value.
        /// </summary>
        public string ProviderVersion { get; private set; }

        /// <summary>
        /// Gets the version of the remote server. This property is set during initialization when the <see cref="RemoteProvider"/> property
        /// is assigned a new value.
        /// </summary>
        public Version ServerVersion { get; private set; }

        public string Username { get; set; }
        public string UserHostAddress { get; set; }
        public Guid WebSessionId { get; set; }

        #region Construction

        public RemoteDataProviderAdapter()
        {
            this.CreatedOn = DateTime.UtcNow;
        }

        #endregion // Construction

        #region Members

        /// <summary>
        /// Releases all resources used by this instance.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Runs its cleanup only once; later calls return at once because _isDisposed is set at the
        /// end.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;

            if (disposing)
            {
                if (this.RemoteProvider != null)
                {
                    _logger.Debug("Closing remote data provider in session {0}.", this.WebSessionId);
                    // Releases the provider's COM reference rather than disposing it; ShutDown is
                    // the path that disposes the inner Provider.
                    RemoteProvider.ReleaseIfComObject();
                }

                if (this.Connector != null)
                {
                    // The cast assumes the connector is a WCF channel; a connector that is not one
                    // throws InvalidCastException here.
                    var ci = (ICommunicationObject)this.Connector;
                    try
                    {
                        // Close on a faulted WCF channel throws, so a faulted channel is aborted
                        // instead.
                        if (ci.State != CommunicationState.Faulted)
                            ci.Close();
                        else
                            ci.Abort();
                    }
                    catch (TimeoutException) { ci.Abort(); }
                    catch (CommunicationException) { ci.Abort(); }
                }
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Notifies the portal that we're still alive by calling the respective method on the <see cref="IRemoteUserConnector"/> instance.
        /// </summary>
        public bool IsAlive()
        {
            try
            {
                _logger.Debug("Sending IsAlive({0}) to the portal", this.WebSessionId);
                // Throws NullReferenceException if Connector was never set; the catch turns that
                // into false.
                return this.Connector.IsAlive(this.WebSessionId);
            }
            catch(Exception e)
            {
                _logger.Error(e, "FAILED calling IsAlive()!");
                return false;
            }
        }

        /// <summary>
        /// async void: callers cannot await this or see its failures, so every exception must be
        /// caught and logged inside.
        /// </summary>
        public async void ShutDown()
        {
            try
            {
                await Task.Run(() =>
                {
                    var dataprov = this.RemoteProvider;
                    if (dataprov == null)
                        return;

                    // Disposes the provider first so the portal is only told to disconnect after
                    // local resources are released.
                    var prov = (IDisposable)dataprov.Provider;
                    if (prov == null)
                        return;

                    prov.Dispose();
                });  //Close remote data provider.
                // Runs only if the provider step did not throw; a failure there skips the portal
                // disconnect.
                await Task.Run(() => this.Connector.Disconnect(this.WebSessionId));  //Close connection on portal.
            }
            catch (Exception e)
            {
                _logger.Error(e, "FAILED shutting down!");
            }
        }

        #endregion  // Members
    }
}
