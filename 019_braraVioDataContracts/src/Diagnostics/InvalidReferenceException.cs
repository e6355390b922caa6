using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// A <see cref="OrgDataException"/> thrown when an entity couldn't be saved because it has invalid (nonexistent) references.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class InvalidReferenceException : OrgDataException
    {
        /// <summary>
        /// Constructors without a message use a fixed English text, not a resource.
        /// </summary>
        public InvalidReferenceException() : base(message: "Invalid reference found!") { }
        public InvalidReferenceException(string message) : base(message) { }
        /// <summary>
        /// Keeps the default message and attaches the cause as the inner exception.
        /// </summary>
        public InvalidReferenceException(Exception innerException) : base(message: "Invalid reference found!", inner: innerException) { }
        public InvalidReferenceException(string message, Exception innerException) : base(message, innerException) { }
    }
}
