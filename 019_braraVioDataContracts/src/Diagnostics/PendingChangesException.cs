/*
 * Signals pending changes for a type and holds only that type; the message is the framework's
 * default.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// A pending change exception
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class PendingChangesException : OrgDataException
    {
        public Type Type { get; set; }
        public PendingChangesException(Type type) { Type = type; }
    }
}
