using System;
using braraVio.Data.Messages;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// Exception that captures Circular References between entities
    /// </summary>
    public class CircularReferenceException : OrgDataException
    {
        /// <summary>
        /// Creates a new instance of a <see cref="CircularReferenceException"/> exception.
        /// </summary>
        public CircularReferenceException() : base(Resources.Error_CircularReferenceOrRelation) { }

        /// <summary>
        /// Creates a new instance of a <see cref="CircularReferenceException"/> exception.
        /// </summary>
        /// <param name="message">Message to output with the exception</param>
        public CircularReferenceException(string message) : base(message) { }

        /// <summary>
        /// Creates a new instance of a <see cref="CircularReferenceException"/> exception.
        /// </summary>
        /// <param name="innerException">Exception that gets nested in the exception</param>
        public CircularReferenceException(Exception innerException) : base(Resources.Error_CircularReferenceOrRelation, innerException) { }

        /// <summary>
        /// Creates a new instance of a <see cref="CircularReferenceException"/> exception.
        /// </summary>
        /// <param name="message">Message to output with the exception</param>
        /// <param name="innerException">Exception that gets nested in the exception</param>
        public CircularReferenceException(string message, Exception innerException) : base(message, innerException) { }
    }
}
