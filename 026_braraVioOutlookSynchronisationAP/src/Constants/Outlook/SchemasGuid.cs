/*
 * MAPI public-strings property set GUID, under which Outlook keeps user-defined named properties.
 */
using System;

namespace braraVio.Outlook.Synchronisation.API.Constants.Outlook
{
    public class SchemasGuid
    {
        public static Guid CustomProperty = new ("{00020329-0000-0000-C000-000000000046}");
    }
}
