/*
 * Sentinel dates: 30 Dec 1899 is OLE Automation day zero, and 1 Jan 4501 is Outlook's empty date;
 * the Unix epoch is also listed. All three have Unspecified kind.
 */
using System;

namespace braraVio.Outlook.Synchronisation.API.Constants.Syncing
{
    public class Boundaries
    {
        public static readonly DateTime DefaultOrgDateTime = new (1899, 12, 30, 0, 0, 0, DateTimeKind.Unspecified);
        public static readonly DateTime DefaultOlDateTime  = new (4501, 01, 01, 0, 0, 0, DateTimeKind.Unspecified);
        public static readonly DateTime UnixEpoch          = new (1970, 1, 1, 0, 0, 0, 0, DateTimeKind.Unspecified);
    }
}
