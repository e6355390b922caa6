using System;

namespace braraVio.Core.Interop.Diagnostics
{
    /// <summary>
    /// Thrown by DataServerProxy.Open when the OrgDb server refuses the session for this reason.
    /// </summary>
    [Serializable]
    public class LicenseExpiredException : Exception
    {
        public LicenseExpiredException()
        {
        }
    }
}
