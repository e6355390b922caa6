using braraVio.Data.Contracts;

using System;

namespace braraVio.Security.Shared
{
    /// <summary>
    /// Both environment ids stay null unless the instance is resolved through the container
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
        public int? AppDomainId { get; set; }
        /// <summary>
        /// Id of the current process
        /// </summary>
        public int? ProcessId { get; set; }
    }
}
