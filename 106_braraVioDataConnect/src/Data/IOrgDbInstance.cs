using System;

namespace braraVio.DataConnect.Data
{
    /// <summary>
    /// A local OrgDb database that the connector serves to the portal (089's LocalOrgDbInstance, 057's OrgDbInstance).
    /// </summary>
    public interface IOrgDbInstance
    {
        bool IsDisabled { get; set; }

        string Name { get; set; }

        string OdbPath { get; set; }

        Guid Oid { get; set; }

        string ServerVersion { get; set; }

        int UniqueId { get; set; }
    }
}
