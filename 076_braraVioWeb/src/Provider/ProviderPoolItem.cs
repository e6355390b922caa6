using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.Web.ComponentModel;
using braraVio.Web.Configuration;
using braraVio.Web.Data;
using braraVio.Web.Diagnostics;
using braraVio.Web.Public;
using log4net;

namespace braraVio.Web.Provider
{
    /// <summary>
    /// A local domain of the pool: it hands a web session an adapter with the provider of one of
    /// its OrgDb instances (by name: the site database's OrgDbInstances, else the providers of the
    /// braraVioWeb section) and takes it back.
    /// </summary>
    public class ProviderPoolItem : IProviderPoolItem
    {
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(ProviderPoolItem));

        private readonly ConcurrentDictionary<Guid, IProviderAdapter> _activeAdapters = new ConcurrentDictionary<Guid, IProviderAdapter>();
        private readonly ILifetimeScope _scope;

        public ProviderPoolItem(string domain, ILifetimeScope scope)
        {
            Domain = domain;
            _scope = scope;
        }

        public IDictionary<Guid, IProviderAdapter> ActiveAdapters => _activeAdapters;

        public string CustomerId => null;

        public string Domain { get; }

        public int DomainId => 0;

        public bool IsRemotePoolItem => false;

        /// <summary>
        /// Gives the session an adapter holding a new provider of the named instance (not opened).
        /// </summary>
        /// <exception cref="BraraVioDataWebException">The domain has no such instance.</exception>
        public IProviderAdapter GetAdapter(IBraraVioWebSession session, string providerName)
        {
            var odbPath = FindOdbPath(providerName) ?? throw new BraraVioDataWebException($"The domain '{Domain}' has no provider '{providerName}'!");
            var adapter = session.CreateAdapter();
            adapter.SetProvider(_scope.Resolve<ProviderFactory>().CreateProvider(providerName, odbPath), ProviderState.Connected);
            _activeAdapters[adapter.WebSessionId] = adapter;
            return adapter;
        }

        /// <summary>
        /// Takes the adapter back and closes its provider.
        /// </summary>
        public void Release(IProviderAdapter adapter)
        {
            _activeAdapters.TryRemove(adapter.WebSessionId, out _);
            adapter.SetState(ProviderState.Disconnected);
            adapter.Dispose();
        }

        public void Dispose()
        {
            foreach (var adapter in _activeAdapters.Values.ToList())
                Release(adapter);
        }

        private string FindOdbPath(string providerName)
        {
            using (var context = _scope.Resolve<IOrgDataWebContext>())
            {
                var instance = context.OrgDbInstances.FirstOrDefault(p => p.Name == providerName && !p.IsDisabled);
                if (instance != null)
                    return instance.OdbPath;
            }

            _logger.Debug("No OrgDb instance '{0}' in the site database; looking at the configured providers.", providerName);
            return WebConfigurationSectionHandler.Instance.OrgDataProviderInstances.Cast<ProviderInstance>()
                                                 .FirstOrDefault(p => string.Equals(p.Name, providerName, StringComparison.OrdinalIgnoreCase))?.Path;
        }
    }
}
