/*
 * Validates a license by recomputing a hash over its fields, then testing its expiry against the
 * current UTC time.
 */
using braraVio.Common.Crypto;
using braraVio.Licensing.Contracts;
using System;

namespace braraVio.Metadata.Public.Licensing
{
    public static class LicenseValidator
    {
        public enum ValidationResult
        {
            Success,
            Expired,
            Checksum
        }

        public static string CreateChecksum(ILicense license)
        {
            // The fields are joined with hyphens, so editing any of them, such as Expires, changes
            // the hash.
            return PasswordHashProvider.CreateMD5Hash($"{license.LicenseKey}-{license.MaxUsers}-{license.MaxUsersConcurrent}-{license.SerialNumber}-{license.Expires}-{license.Version}");
        }

        public static ValidationResult Validate(ILicense license)
        {
            // The checksum is tested before expiry, so a tampered license reports Checksum even
            // when it has also expired.
            if (license.Checksum != CreateChecksum(license))
            {
                return ValidationResult.Checksum;
            }
            if (license.Expires < DateTime.UtcNow)
            {
                return ValidationResult.Expired;
            }
            return ValidationResult.Success;
        }
    }
}
