using System;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Licensing.Contracts
{
    /// <summary>
    /// A licence as its checksum is built from (see braraVio.Metadata.Public.Licensing.LicenseValidator).
    /// </summary>
    public interface ILicense : IDataEntityBase
    {
        string Checksum { get; }

        DateTime Expires { get; }

        Guid LicenseKey { get; }

        int MaxUsers { get; }

        int MaxUsersConcurrent { get; }

        string SerialNumber { get; }

        string Version { get; }
    }
}
