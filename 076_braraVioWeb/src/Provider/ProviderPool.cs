using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Runtime.Serialization;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Web.Configuration;
using braraVio.Web.Data;
using braraVio.Web.Public;

namespace braraVio.Web.Provider
{
    /// <summary>
    ///     The provider pool class.
    /// </summary>
    [Serializable]
    public class ProviderPool : IProviderPool, ISerializable
    {
        #region Static Fields

        /// <summary>
        ///     The logger for this class.
        /// </summary>
        /// <remarks>Uses Log4Net.</remarks>
        /// <see cref="log4net" />
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof (ProviderPool));

        #endregion

        #region Fields

        /// <summary>
        /// The domains
        /// </summary>
        private readonly ConcurrentDictionary<string, IProviderPoolItem> _domains = 
            new ConcurrentDictionary<string, IProviderPoolItem>();

        /// <summary>
        ///     Gets or sets the adapters.
        /// </summary>
        /// <value>The adapters.</value>
        private IDictionary<Guid, IProviderAdapter> _adapters;

        /// <summary>
        ///     Gets or sets list of the authentication IDs of currently authenticated sessions.
        /// </summary>
        /// <value>The authentication ids.</value>
        private IList<Guid> _authenticationIds;

        /// <summary>
        ///     Gets or sets a value indicating whether the object has been disposed.
        /// </summary>
        /// <value>A value indicating whether the object has been disposed.</value>
        private bool _isDisposed;

        #endregion

        #region Implementation of IProviderPool

        /// <summary>
        ///     Gets the adapter unique identifier.
        /// </summary>
        /// <value>The adapter unique identifier.</value>
        public Guid AdapterId { get; private set; }
    
        /// <summary>
        ///     Gets the pending session adapters.
        /// </summary>
        /// <value>The pending session adapters.</value>
        public IDictionary<Guid, IProviderAdapter> PendingAdapters
            => _adapters ?? (_adapters = new ConcurrentDictionary<Guid, IProviderAdapter>());
        
        /// <summary>
        ///     Gets the authentication ids.
        /// </summary>
        /// <value>The authentication ids.</value>
        public IList<Guid> AuthenticationIds
            => _authenticationIds ?? (_authenticationIds = new List<Guid>());

        /// <summary>
        ///     Gets the number of registered domains.
        /// </summary>
        /// <value>The count.</value>
        public int Count => _domains.Count;

        /// <summary>
        ///     Gets the registered domains.
        /// </summary>
        /// <value>The registered domains.</value>
        public IEnumerable<IProviderPoolItem> RegisteredDomains => _domains.Values;

        /// <summary>
        ///     Gets the registered domain names.
        /// </summary>
        /// <value>The domain names.</value>
        public IEnumerable<string> DomainNames => _domains.Values.Select(s => s.Domain);

        /// <summary>
        ///     Adds the supplied domain to the pool and returns the pool item assigned.
        /// </summary>
        /// <param name="domain">The domain of the provider required.</param>
        /// <param name="item">The pool item used to add to the pool registry.</param>
        /// <returns>The pool item added.</returns>
        public IProviderPoolItem Add(string domain, IProviderPoolItem item)
        {
            // A null domain makes the ContainsKey check below throw ArgumentNullException. That
            // check uses the dictionary's default ordinal, case-sensitive key comparison, unlike
            // Get and ContainsDomain. If another thread adds the same domain after the check,
            // AddOrUpdate keeps and returns the existing item instead of the one supplied.
            _logger.Debug("Adding domain '{0}' to the pool", domain);

            // Is there a pool registered for the domain?
            if (_domains.ContainsKey(domain))
                throw new InvalidOperationException($"FAILED! Domain '{domain}' already exists in the pool.");

            // Return the added pool item
            return _domains.AddOrUpdate(domain, item, (s, poolItem) => poolItem);
        }

        public void CleanupService(Guid connectorId, string customerId, int reason = 0) {
        }

        /// <summary>
        ///     Determines whether the pool contains an entry for the supplied domain.
        /// </summary>
        /// <param name="domain">The domain.</param>
        /// <returns><c>true</c> if the specified domain is contains domain; otherwise,<c>false</c>.</returns>
        /// <see cref="bool" />
        public bool ContainsDomain(string domain) => _domains.Keys.Any(p => p.Equals(domain, StringComparison.OrdinalIgnoreCase));

        /// <summary>
        ///     Gets an OrgData service provider from the pool.
        /// </summary>
        /// <param name="domain">The domain of the service required.</param>
        /// <returns>The provider's pool item requested, or null if the pool registry does not contain the assigned domain.</returns>
        public IProviderPoolItem Get(string domain)
        {
            // The keys are scanned for a case-insensitive match, so "Local" finds an entry stored
            // as "local". If several keys differ only by case, the first one enumerated wins. A
            // null domain matches nothing and returns null.
            string key = _domains.Keys.FirstOrDefault(p => p.Equals(domain, StringComparison.OrdinalIgnoreCase));
            if (key == null) return null;

            IProviderPoolItem item;
            // The key can be removed by another thread between the scan and this lookup, which
            // then yields null.
            return !_domains.TryGetValue(key, out item) ? null : item;
        }

        /// <summary>
        ///     Initializes the OrgData service provider pools, from the service configuration file.
        /// </summary>
        /// <exception cref="System.Configuration.ConfigurationErrorsException">FAILED retrieving the web database context!</exception>
        public void Initialize()
        {
            // Every failure below, including a missing container or context, is logged and
            // rethrown.
            try
            {
                // Check for the container
                ILifetimeScope scope = WebApiApplication.Scope;
                if (scope == null)
                    throw new NullReferenceException("FAILED retrieving the IoC container!");

                // Is local provider enabled?
                if (WebConfigurationSectionHandler.Instance.AllowLocal)
                {
                    // Action using a new lifetime scope instance
                    using (IOrgDataWebContext context = WebApiApplication.Scope.Resolve<IOrgDataWebContext>())
                    {
                        // Returning early when no local database instances exist is not an error;
                        // the pool is simply left without a local entry.
                        if (context == null)
                        {
                            throw new ConfigurationErrorsException("FAILED retrieving the web database context!");
                        }

                        // Local database ready for OrgDatabase service?
                        if (!context.OrgDbInstances.Any())
                            return;
                        // Create a new local pool item
                        IProviderPool pool = scope.Resolve<IProviderPool>();
                        // The item is keyed by its own Domain value, not by the string passed to
                        // the resolve. It is added to the pool resolved from the scope. Add throws
                        // if that domain is already registered, so a second Initialize against the
                        // same pool fails.
                        IProviderPoolItem poolItem = scope.Resolve
                            <IProviderPoolItem>(new TypedParameter(typeof (string), "local"));

                        // Add the pool item to the providers dictionary
                        pool.Add(poolItem.Domain, poolItem);
                    }
                }
            }
            catch (Exception ex)
            {
                // Write the error and rethrow
                _logger.Error(ex, "FAILED initializing the provider pool!");
                // A bare throw rethrows the original exception with its stack trace intact.
                throw;
            }
        }

        /// <summary>
        ///     Disconnects and removes any entry for the supplied domain.
        /// </summary>
        /// <param name="domain">The domain.</param>
        /// <returns><c>true</c> if the specified domain is removeed; otherwise, <c>false</c>.</returns>
        public bool Remove(string domain)
        {
            // A domain that is not present counts as removed and returns true. This lookup is
            // exact-case, unlike Get.
            if (!_domains.ContainsKey(domain)) return true;

            // Fetch, remove, and dispose the pool item
            IProviderPoolItem item = null;

            // The item is disposed only if this call removed it. A concurrent Remove that loses
            // the race gets false and disposes nothing.
            try
            {
                return _domains.TryRemove(domain, out item);
            }
            finally
            {
                if (item != null) item.Dispose();
            }
        }

        /// <summary>
        ///     Removes the identifier from the set authenticationIds.
        /// </summary>
        /// <param name="connectorId">The connector's unique identifier.</param>
        /// <returns><c>true</c> if the item is removed; or <c>false</c>.</returns>
        public bool RemoveId(Guid connectorId)
        {
            try
            {
                return _authenticationIds.Remove(connectorId);
            }
            catch (Exception ex)
            {
                // Failures are logged and reported as false rather than thrown.
                _logger.Error(ex, "FAILED removing ID {0} from the authenticationIds list!", connectorId);
                return false;
            }
        }

        #endregion

        #region Implementation of ISerializable

        /// <summary>
        /// Populates the specified <see cref="T:System.Runtime.Serialization.SerializationInfo" /> with the data needed to serialize the target object.
        /// </summary>
        /// <param name="context">The destination (see <see cref="T:System.Runtime.Serialization.StreamingContext" />) for this serialization.</param>
        /// <param name="info">The <see cref="T:System.Runtime.Serialization.SerializationInfo" /> to populate with data.</param>
        /// <exception cref="T:System.Security.SecurityException">The caller does not have the required permission. </exception>
        /// <filterpriority>2</filterpriority>
        public void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // Only domain names are written, not the pool items themselves. Reading
            // AuthenticationIds and PendingAdapters creates empty collections if none exist yet,
            // so neither value is written as null.
            info.AddValue("AdapterId", AdapterId);
            info.AddValue("DomainNames", DomainNames.ToList());
            info.AddValue("AuthenticationIds", AuthenticationIds);
            info.AddValue("PendingAdapters", PendingAdapters);
        }

        #endregion

        #region Implementation of IDisposable

        /// <summary>
        ///     Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        /// <filterpriority>2</filterpriority>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        ///     Releases unmanaged and - optionally - managed resources.
        /// </summary>
        /// <param name="disposing">
        ///     <c>true</c> to release both managed and unmanaged resources; <c>false</c> to release only
        ///     unmanaged resources.
        /// </param>
        protected void Dispose(bool disposing)
        {
            // Repeated Dispose calls return here, so pool items are disposed at most once by the
            // pool.
            if (_isDisposed) return;

            if (disposing)
            {
                // Each item is disposed before the dictionary is cleared. Pending adapters and
                // authentication ids are left untouched.
                foreach (var item in _domains)
                    item.Value.Dispose();

                _domains.Clear();
            }

            _isDisposed = true;
        }
        #endregion

        #region Constructors and Destructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="ProviderPool" /> class.
        /// </summary>
        public ProviderPool()
        {
            // Each pool instance gets its own new identifier.
            AdapterId = Guid.NewGuid();
        }

        #endregion
    }
}
