using System;
using System.Collections.Generic;
using braraVio.OrgDataFacade.Public;

namespace braraVio.Web.Public
{
    /// <summary>
    /// The web site's pool of data providers, one item per domain (076's ProviderPool); the
    /// members that 127's snapshot reads.
    /// </summary>
    public interface IProviderPool
    {
        Guid AdapterId { get; }

        IList<Guid> AuthenticationIds { get; }

        int Count { get; }

        IEnumerable<string> DomainNames { get; }

        IDictionary<Guid, IProviderAdapter> PendingAdapters { get; }

        IEnumerable<IProviderPoolItem> RegisteredDomains { get; }

        // What the web site (076) calls: its start, its login and the pool's own Initialize.
        IProviderPoolItem Add(string domain, IProviderPoolItem item);

        bool ContainsDomain(string domain);

        IProviderPoolItem Get(string domain);

        void Initialize();
    }

    /// <summary>
    /// One domain of the pool, local or served by a portal connector (106's IRemoteProviderPoolItem).
    /// </summary>
    public interface IProviderPoolItem : IDisposable
    {
        string CustomerId { get; }

        string Domain { get; }

        int DomainId { get; }

        bool IsRemotePoolItem { get; }
    }

    /// <summary>
    /// A web session's hold on a provider of the pool (076's ProviderAdapter).
    /// </summary>
    public interface IProviderAdapter : IDisposable
    {
        DateTime Created { get; }

        string CurrentCultureName { get; set; }

        string HostAddress { get; set; }

        /// <summary>
        /// The session's data provider (076's sessions and controllers work through it).
        /// </summary>
        IOrgDataProvider Provider { get; }

        ProviderState State { get; }

        Guid WebSessionId { get; }

        void SetProvider(IOrgDataProvider provider, ProviderState state);

        void SetState(ProviderState state);
    }

    /// <summary>
    /// The state of a provider adapter: none yet, holding a provider that its pool item handed out,
    /// or taken back by the pool item.
    /// </summary>
    public enum ProviderState
    {
        None,
        Connected,
        Disconnected
    }

    /// <summary>
    /// A provider adapter's change of state (076's ProviderAdapter.StateChanged).
    /// </summary>
    public class StateChangedEventArgs : EventArgs
    {
        public ProviderState OldState { get; set; }

        public ProviderState NewState { get; set; }
    }
}
