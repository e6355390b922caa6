using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// The base class to be inherited from exceptions thrown by an object defined in braraVio.Data namespace
    /// </summary>
    [Serializable]
    [Guid("CFC98240-77C5-441C-8646-6E24C9CA62D8")]
    [ComVisible(true)]
    public abstract class OrgDataException : Exception
    {
        /// <summary>
        /// Abstract root of the data-layer exceptions, so handlers can catch them all through one
        /// type.
        /// </summary>
        protected OrgDataException() { }
        protected OrgDataException(string message) : base(message) { }
        /// <summary>
        /// Uses an empty message when only an inner exception is given.
        /// </summary>
        protected OrgDataException(Exception inner) : base("", inner) { }
        protected OrgDataException(string message, Exception inner) : base(message, inner) { }
        protected OrgDataException(SerializationInfo info, StreamingContext context) : base(info, context) { }
    }
}
