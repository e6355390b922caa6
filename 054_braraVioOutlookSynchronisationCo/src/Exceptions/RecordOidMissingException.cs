/*
 * Serializable exception that adds no data of its own, only the standard message and
 * inner-exception constructors.
 */
using System;

namespace braraVio.Outlook.Synchronisation.Common.Exceptions
{
    [Serializable]
    public class RecordOidMissingException : Exception
    {
        public RecordOidMissingException() { }
        public RecordOidMissingException(string message) : base(message) { }
        public RecordOidMissingException(string message, Exception inner) : base(message, inner) { }
    }
}
