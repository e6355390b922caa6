/*
 * Describes one domain registered in a pool, linking back to the pool and its parent connector id,
 * with active adapters keyed by Guid.
 */
namespace braraVio.PortalConnector.Contracts
{
    using System;
    using System.Collections.Generic;

    public interface IConnectorPoolItemInfo
    {
        IDictionary<Guid, IRemoteDataProviderAdapterInfo> ActiveAdapters { get; }

        Guid ParentConnectorId { get; set; }

        string Domain { get; set; }

        IConnectorPoolInfo Pool { get; set; }
    }
}
