/*
 * Describes one connector's pool: its id, the domains registered under it, their names, a count,
 * and a connect result with its error code.
 */
namespace braraVio.PortalConnector.Contracts
{
    using System;
    using System.Collections.Generic;
    using DataConnect.Model;
    using Web.Public;

    public interface IConnectorPoolInfo
    {
        Guid ConnectorId { get; set; }

        int Count { get; }

        IEnumerable<IDomainName> DomainNames { get; }
        ServiceConnectErrorCode ErrorCode { get; set; }
        ICollection<IConnectorPoolItemInfo> RegisteredDomains { get; }
        ServiceConnectResult Result { get; set; }
    }
}
