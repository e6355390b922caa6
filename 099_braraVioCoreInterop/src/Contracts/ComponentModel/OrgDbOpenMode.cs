using System;

namespace braraVio.Core.Interop.Contracts.ComponentModel
{
    /// <summary>
    /// How a legacy database is opened; DataServerProxy.Open turns each flag into the server's value.
    /// </summary>
    [Flags]
    public enum OrgDbOpenMode
    {
        ORG_OPEN_NORMAL = 0,
        ORG_OPEN_READONLY = 1,
        ORG_OPEN_NOMSG = 2,
        ORG_OPEN_AFRESH = 4,
        ORG_OPEN_EXCLUSIVE = 8,
        ORG_OPEN_QUEUERETRY = 16,
        ORG_OPEN_RENEW = 32,
        ORG_OPEN_NORIGHTS = 64
    }
}
