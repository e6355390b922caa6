/*
 * Read-only, serializable snapshot of a provider adapter's creation time, culture, host address,
 * state and web session id; ProviderPoolItemInfo builds one for each active and pending adapter.
 */
using braraVio.Web.Public;
using System;

namespace braraVio.PortalAdmin.Public.Model
{
    [Serializable]
    public class ProviderAdapterInfo
    {
        #region Class Implementation.

        public DateTime Created { get; }

        public string CurrentCultureName { get; }

        public string HostAddress { get; }

        public ProviderState State { get; }

        public Guid WebSessionId { get; }

        /// <summary>
        /// The get-only properties can be set only in this constructor, so they keep the adapter's
        /// values as of construction.
        /// </summary>
        public ProviderAdapterInfo(IProviderAdapter adapter)
        {
            Created = adapter.Created;
            CurrentCultureName = adapter.CurrentCultureName;
            HostAddress = adapter.HostAddress;
            State = adapter.State;
            WebSessionId = adapter.WebSessionId;
        }

        #endregion Class Implementation.
    }
}
