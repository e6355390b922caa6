/*
 * Serializable data exception for a second session in one process. The parameterless and
 * inner-only constructors chain to the message overloads with a fixed default message.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using braraVio.Data.Contracts.Diagnostics;

namespace braraVio.Metadata.Contracts.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class DuplicateSessionException : OrgDataException
    {
        public DuplicateSessionException() : this("There already exists a session in this process!")
        {
        }

        public DuplicateSessionException(string message) : base(message)
        {
        }

        public DuplicateSessionException(Exception inner) : this("There already exists a session in this process!", inner)
        {
        }

        public DuplicateSessionException(string message, Exception inner) : base(message, inner)
        {
        }

        /// <summary>
        /// The runtime calls this during deserialization, and it restores only what the base type
        /// reads.
        /// </summary>
        public DuplicateSessionException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
