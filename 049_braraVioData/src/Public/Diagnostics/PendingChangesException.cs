/*
 * Reports pending changes on the given Type and passes no message to the base.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Public.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class PendingChangesException : OrgDataException
    {
        public Type Type { get; set; }

        public PendingChangesException(Type type)
        {
            Type = type;
        }
    }
}
