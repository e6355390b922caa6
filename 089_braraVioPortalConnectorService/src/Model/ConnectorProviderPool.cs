/*
 * Keeps one pool item per domain name, each resolved from an Autofac lifetime scope that the pool
 * opens when it is built and ends in Dispose. Add, Remove and Clear run under one shared lock,
 * while Count, DomainNames, RegisteredDomains, ContainsDomain and Get read the dictionary without
 * it. Clear starts disposal of every item on background tasks, empties the map, and then has
 * NotifyChangesScheduler tell subscribers that "ActiveAdapters" changed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;

namespace braraVio.PortalConnector.Service.Model
{
    public class ConnectorProviderPool : IConnectorProviderPool, IDisposable
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(ConnectorProviderPool));
        private readonly IDictionary<string, IConnectorProviderPoolItem> _domains = new Dictionary<string, IConnectorProviderPoolItem>();
        private bool _isDisposed;
        private readonly object _syncLock = new object();

        private readonly ILifetimeScope _scope;

        
        #region Constructors

        public ConnectorProviderPool()
        {
            // The scope is a child of the service's static container; every item is resolved from
            // it and also receives it, so ending it in Dispose ends what was resolved here.
            _scope = PortalConnectorService.IoCContainer.BeginLifetimeScope();
        }

        #endregion

        #region Properties

        public Guid ConnectorId { get; set; }

        public int Count => _domains.Count;

        #endregion Properties

        #region IConnectorAdapterCollection members
        public IEnumerable<string> DomainNames => _domains.Keys;

        public ICollection<IConnectorProviderPoolItem> RegisteredDomains => _domains.Values;

        public IConnectorProviderPoolItem Add(string domain)
        {
            lock (_syncLock)
            {
                // A domain can be added only once; adding it again throws instead of replacing the
                // existing item.
                if (_domains.ContainsKey(domain))
                {
                    throw new InvalidOperationException(string.Format("Domain '{0}' already exists!", domain));
                }

                // Create new instance and set its domain
                var instance = _scope.Resolve<IConnectorProviderPoolItem>(new NamedParameter("pool", this), new NamedParameter("scope", _scope));
                // The item is resolved with the pool and scope as named constructor arguments, so
                // the domain can only be set afterwards.
                instance.Domain = domain;

                if (_domains.ContainsKey(domain))
                {
                    _domains[domain] = instance;
                }
                else
                {
                    _domains.Add(domain, instance);
                }

                return instance;
            }
        }

        public void Clear()
        {
            _logger.Debug("Clearing the connector provider pool...");

            lock (_syncLock)
            {
                ConnectorId = Guid.Empty;

                // Disconnect all user adapters and unregister the connector 
                foreach (var adapter in _domains.Select(dom => dom.Value).ToArray())
                {
                    // Each item is disposed on its own task, so Clear returns without waiting and
                    // the lock is not held while adapters log out.
                    Task.Factory.StartNew(adapter.Dispose);
                }

                _domains.Clear();
            }

            try
            {
                // The scheduler is resolved and notified on a background task after the lock is
                // released, so a slow subscriber does not hold up Clear.
                Task.Factory.StartNew(() => _scope.Resolve<NotifyChangesScheduler>().NotifyPropertyChanged("ActiveAdapters"));
            }
            catch (System.ServiceModel.EndpointNotFoundException)
            {
                // Happens when the Portal Connector console is started before the management GUI is loaded
                // the first time.
                ;
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED a notification to the management GUI!");
            }
        }

        public bool ContainsDomain(string domain)
        {
            return _domains != null && _domains.ContainsKey(domain);
        }

        public IConnectorProviderPoolItem Get(string domain)
        {
            return ContainsDomain(domain) ? _domains[domain] : null;
        }

        public bool Remove(string domain)
        {
            lock (_syncLock)
            {
                // An unknown domain returns true, so callers get the same result whether the
                // domain was removed now or was never there.
                if (_domains == null || !ContainsDomain(domain))
                {
                    return true;
                }

                return _domains.Remove(domain);
            }
        }

        public bool Remove(IConnectorProviderPoolItem item)
        {
            lock (_syncLock)
            {
                // Removal is keyed by the item's Domain, so whatever item is stored under that
                // name is removed, even if it is a different instance.
                if (_domains == null || !ContainsDomain(item.Domain))
                {
                    return true;
                }

                return _domains.Remove(item.Domain);
            }
        }
        #endregion

        #region IDisposable members

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // Only the first call does any work; later calls return at once.
            if (_isDisposed)
            {
                return;
            }

            if (disposing && _scope != null)
            {
                _scope.Dispose();
            }

            _isDisposed = true; 
        }
        #endregion        
    }
}
