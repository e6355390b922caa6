/*
 * User view that adds the current license model and tenant, concurrent and permanent license
 * lists, a tenant collection whose Owner points back to this user, and a separate SecurityUser.
 */
using braraVio.Common.Contracts.Json;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Licensing.Contracts;
using System.Collections.Generic;

namespace braraVio.Metadata.Public.Model
{
    public interface IDataUser :IUser, IJsonSerializable
    {
        LicenseModel CurrentLicenseModel { get; set; }
        ITenant CurrentTenant { get; set; }

        IEnumerable<ILicense> ConcurrentLicenses { get; }
        IEnumerable<ILicense> PermanentLicenses { get; }

        IUserTenants Tenants { get; }
        IUser SecurityUser { get; }
    }
}
