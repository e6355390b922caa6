/*
 * Reports invalid references, using a fixed default message unless one is supplied, and can wrap
 * the exception that caused it.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Public.Diagnostics
{
    /// <summary>
    /// Occures if invalid references are detected.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class InvalidReferenceException : OrgDataException
    {
        public InvalidReferenceException() :
            base("Invalid reference found!")
        {
        }

        public InvalidReferenceException(string message) :
            base(message)
        {
        }

        /// <summary>
        /// Keeps the default text and preserves the cause as the inner exception.
        /// </summary>
        public InvalidReferenceException(Exception innerException) :
            base("Invalid reference found!", innerException)
        {
        }

        public InvalidReferenceException(string message, Exception innerException) :
            base(message, innerException)
        {
        }
    }
}
