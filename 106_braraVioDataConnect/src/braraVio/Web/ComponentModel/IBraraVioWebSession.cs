using System;
using braraVio.Web.Public;

namespace braraVio.Web.ComponentModel
{
    /// <summary>
    /// A session of the web site (076's BraraVioWebSession); the members that 127's snapshot reads.
    /// </summary>
    public interface IBraraVioWebSession
    {
        DateTime CreatedOn { get; }

        string CurrentCultureName { get; set; }

        DateTime LastAccess { get; }

        string LicenseType { get; set; }

        string RequestedProvider { get; set; }

        Guid SessionId { get; }

        WebSessionState State { get; set; }

        string UserHostAddress { get; set; }

        string Username { get; set; }

        // What 076's login and controllers use: the session's domain, its provider adapter.
        IProviderPoolItem DomainInstance { get; set; }

        IProviderAdapter ProviderAdapter { get; }

        IProviderAdapter CreateAdapter();
    }

    /// <summary>
    /// How a web session ended.
    /// </summary>
    public enum WebSessionState
    {
        LoggedOff,
        SessionExpired,
        Terminated
    }
}
