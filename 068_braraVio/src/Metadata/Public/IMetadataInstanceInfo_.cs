/*
 * Describes a running instance by process, app domain, required features, customer and context
 * ids, all read-only, plus a license id, model and name that can be set.
 */
using braraVio.Data.Contracts.ComponentModel;
using System;

namespace braraVio.Metadata.Public
{
    public interface IMetadataInstanceInfo_
    {
        int AppDomainId { get; }
        System.Guid InstanceId { get; }
        int ProcessId { get; }
        string[] RequiredFeatures { get;  }
        string CustomerId { get; }
        Guid LicensingContextId { get; }
        Guid SecurityContextId { get; }
        Guid LicenseId { get; set; }
        LicenseModel LicenseModel { get; set; }
        string LicenseName { get; set; }
    }
}
