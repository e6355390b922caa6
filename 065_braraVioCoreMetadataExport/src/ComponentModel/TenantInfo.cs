/*
 * Holds a tenant's name and object ID, built from a database-server tenant object or from values
 * already at hand.
 */
using System;
using braraVio.Common;
using Tenant = braraVio.Interop.DbServer.Tenant;

namespace braraVio.Core.MetadataExport.ComponentModel
{
    public class TenantInfo
    {
        public string Name { get; set; }

        public Guid ObjectId { get; set; }

        public TenantInfo(Tenant tenant)
        {
            Name = tenant.Name;
            // Guid.Parse throws on a null or non-GUID Oid, so a malformed tenant record fails
            // construction.
            ObjectId = Guid.Parse(tenant.Oid);
        }

        public TenantInfo(string name, Guid objectId)
        {
            Name = name;
            ObjectId = objectId;
        }
    }
}
