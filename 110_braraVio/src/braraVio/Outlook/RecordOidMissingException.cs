/*
 * Exception type whose three standard constructors pass their arguments straight to
 * System.Exception; it is marked serializable.
 */
using System;

namespace braraVio.Outlook
{
    [Serializable]
    public class RecordOidMissingException: Exception
    {
        public RecordOidMissingException() : base() { }
        public RecordOidMissingException(string message) : base(message) { }
        public RecordOidMissingException(string message, Exception inner) : base(message, inner) { }
    }
}
