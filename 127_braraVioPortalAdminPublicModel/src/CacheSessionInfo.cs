/*
 * Serializable snapshot of a web session's identity, culture, timing, license, requested provider
 * and state; the properties are settable, so it can be filled by hand or copied from a live
 * session.
 */
using braraVio.Web.ComponentModel;
using System;

namespace braraVio.PortalAdmin.Public.Model
{
    [Serializable]
    public class CacheSessionInfo
    {
        #region Class Implementation.

        public DateTime CreatedOn { get; set; }

        public string CurrentCultureName { get; set; }

        public DateTime LastAccess { get; set; }

        public string LicenseType { get; set; }

        public string RequestedProvider { get; set; }

        public Guid SessionId { get; set; }

        public WebSessionState State { get; set; }

        public string UserHostAddress { get; set; }

        public string Username { get; set; }

        /// <summary>
        /// Leaves every property at its default, for example SessionId as Guid.Empty and the
        /// strings null, until they are assigned.
        /// </summary>
        public CacheSessionInfo()
        {
        }

        /// <summary>
        /// Each value is read once from the session here, so later changes to the session do not
        /// update this object; a null session throws on the first read.
        /// </summary>
        public CacheSessionInfo(IBraraVioWebSession session)
        {
            CreatedOn = session.CreatedOn;
            CurrentCultureName = session.CurrentCultureName;
            LastAccess = session.LastAccess;
            LicenseType = session.LicenseType;
            RequestedProvider = session.RequestedProvider;
            SessionId = session.SessionId;
            State = session.State;
            UserHostAddress = session.UserHostAddress;
            Username = session.Username;
        }

        #endregion Class Implementation.
    }
}
