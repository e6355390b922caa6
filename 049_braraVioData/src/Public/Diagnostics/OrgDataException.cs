/*
 * Abstract base for this library's data exceptions. Its protected constructors only forward to
 * Exception, so one catch of this type covers the whole family.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace braraVio.Data.Public.Diagnostics
{
    [Serializable]
    [Guid("CFC98240-77C5-441C-8646-6E24C9CA62D8")]
    [ComVisible(true)]
    public abstract class OrgDataException : Exception
    {
        protected OrgDataException()
        {
        }

        protected OrgDataException(string message) : base(message)
        {
        }

        /// <summary>
        /// When only an inner exception is given, the message is set to an empty string.
        /// </summary>
        protected OrgDataException(Exception inner) : base("", inner)
        {
        }

        protected OrgDataException(string message, Exception inner) : base(message, inner)
        {
        }

        protected OrgDataException(SerializationInfo info,
            StreamingContext context) : base(info, context)
        {
        }
    }
}
