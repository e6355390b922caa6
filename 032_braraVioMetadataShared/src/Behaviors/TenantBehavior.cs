/*
 * Checks that a tenant is complete: a non-empty name that passes IsValid and a positive SqlCookie,
 * so a cookie of 0 fails.
 */
using braraVio.Data.Contracts;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Shared.Behaviors
{
    public static class TenantBehavior
    {
        public static bool IsModelValid(this Tenant tenant)
        {
            return !string.IsNullOrEmpty(tenant.Name) && tenant.SqlCookie > 0 && tenant.IsValid;
        }
    }
}
