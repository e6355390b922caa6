/*
 * Serializable snapshot of one domain's pool entry. The customer and domain fields come from any
 * pool item, while the adapter maps and service id are filled only when the item is an
 * IRemoteProviderPoolItem.
 */
using braraVio.DataConnect.Model;
using braraVio.Web.Public;
using System;
using System.Collections.Generic;

namespace braraVio.PortalAdmin.Public.Model
{
    [Serializable]
    public class ProviderPoolItemInfo
    {
        #region Class Implementation.

        public IDictionary<Guid, ProviderAdapterInfo> ActiveAdapters { get; } = new Dictionary<Guid, ProviderAdapterInfo>();

        public string CustomerId { get; }

        public string Domain { get; }

        public int DomainId { get; }

        public bool IsRemotePoolItem { get; }

        public IDictionary<Guid, ProviderAdapterInfo> PendingAdapters { get; } = new Dictionary<Guid, ProviderAdapterInfo>();

        public Guid ServiceId { get; }

        public ProviderPoolItemInfo(IProviderPoolItem item)
        {
            CustomerId = item.CustomerId;
            Domain = item.Domain;
            DomainId = item.DomainId;
            IsRemotePoolItem = item.IsRemotePoolItem;

            // For any other item the constructor stops here, leaving both adapter dictionaries
            // empty and ServiceId as Guid.Empty.
            if (!(item is IRemoteProviderPoolItem remoteItem))
                return;

            foreach (var kvp in remoteItem.ActiveAdapters)
            {
                // Each adapter is wrapped in a ProviderAdapterInfo and stored under the same Guid
                // key; pending adapters below are handled the same way.
                ActiveAdapters.Add(kvp.Key, new ProviderAdapterInfo(kvp.Value));
            }

            foreach (var kvp in remoteItem.PendingAdapters)
            {
                PendingAdapters.Add(kvp.Key, new ProviderAdapterInfo(kvp.Value));
            }

            ServiceId = remoteItem.ServiceId;
        }

        #endregion Class Implementation.
    }
}
