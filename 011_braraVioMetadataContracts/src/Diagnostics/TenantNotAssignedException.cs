/*
 * Data exception that carries the Guid of a tenant, set once in the constructor, with the message
 * left to the base default.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.Data.Contracts.Diagnostics;

namespace braraVio.Metadata.Contracts.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class TenantNotAssignedException : OrgDataException
    {
        public Guid TenantObjectId { get; }

        public TenantNotAssignedException(Guid tenantObjectId)
        {
            TenantObjectId = tenantObjectId;
        }
    }
}
