/*
 * The base exception for security failures, derived from OrgDataException, so
 * InvalidCredentialsException can be caught as either type. Each constructor only forwards to the
 * matching base constructor, including the serialization one.
 */
using System;
using System.Runtime.InteropServices;
using braraVio.Data.Contracts.Diagnostics;
using System.Runtime.Serialization;

namespace braraVio.Security.Contracts.Diagnostics
{
    [ComVisible(true)]
    [Guid("26C37B44-94EA-4BA3-8DFE-56BB1C2303E9")]
    [Serializable()]
    public class SecurityException: OrgDataException
    {
        public SecurityException()
        {

        }

        public SecurityException(string message): base(message)
        {

        }

        public SecurityException(string message, Exception innerException) : base(message, innerException)
        {

        }

        public SecurityException(SerializationInfo info, StreamingContext context) : base(info, context)
        {

        }
    }
}
