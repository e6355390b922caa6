/*
 * Serializable, read-only snapshot of a provider pool. The constructor copies its id lists and
 * domain names into new lists and wraps each registered domain in a ProviderPoolItemInfo, so the
 * snapshot does not share the pool's own collections.
 */
using braraVio.Web.Public;
using System;
using System.Collections.Generic;
using System.Linq;

namespace braraVio.PortalAdmin.Public.Model
{
    [Serializable]
    public class ProviderPoolInfo
    {
        #region Class Implementation.

        public Guid AdapterId { get; }

        public IList<Guid> AuthenticationIds { get; }

        public int Count { get; }

        public IEnumerable<string> DomainNames { get; }

        public IList<Guid> PendingAdapters { get; }

        public IList<ProviderPoolItemInfo> RegisteredDomains { get; }

        public ProviderPoolInfo(IProviderPool providerPool)
        {
            AdapterId = providerPool.AdapterId;
            AuthenticationIds = new List<Guid>(providerPool.AuthenticationIds);
            // Count is taken from the pool as given, not computed from any of the copied lists.
            Count = providerPool.Count;
            DomainNames = new List<string>(providerPool.DomainNames);
            // Only the keys of the pool's pending-adapter map are kept, so this list holds adapter
            // ids without the adapters themselves.
            PendingAdapters = new List<Guid>(providerPool.PendingAdapters.Keys);
            RegisteredDomains = new List<ProviderPoolItemInfo>(
                providerPool.RegisteredDomains.Select(s => new ProviderPoolItemInfo(s)));
        }

        #endregion Class Implementation.
    }
}
