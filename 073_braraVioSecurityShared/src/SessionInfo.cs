using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;

using System;
using System.Collections.Generic;

namespace braraVio.Security.Shared
{
    /// <summary>
    /// Both environment ids stay 0 unless the instance is resolved through the container
    /// registration, so a session created with new carries no environment stamp.
    /// </summary>
    public class SessionInfo : ISessionInfo
    {
        public string UserId { get; set; }
        public string AccountId { get; set; }

        public string DomainAccountId { get; set; }

        public bool UserLogged { get; set; }

        public string ClientIpAddress { get; set; }

        public int? UserLogOnHistoryId { get; set; }
        /// <summary>
        /// Id of the current AppDomain. Used to verify environment between operations (write/read)
        /// </summary>
        public int AppDomainId { get; set; }
        /// <summary>
        /// Id of the current process
        /// </summary>
        public int ProcessId { get; set; }

        public InvalidCredentialReason SecurityDenialReason { get; set; }
        public Guid SecurityInstanceId { get; set; }
        public Guid UserObjectId { get; set; }
        public InvalidLicenseReason LicenseDenialReason { get; set; }
        public Guid LicensingInstanceId { get; set; }
        public LicenseModel LicenseModel { get; set; }
        public Guid MetadataIntanceId { get; set; }
        public ICollection<string> MissingFeatures { get; set; } = new List<string>();
        public ICollection<string> RequestedFeatures { get; } = new List<string>();
        public Guid SubscriberObjectId { get; set; }
    }
}
