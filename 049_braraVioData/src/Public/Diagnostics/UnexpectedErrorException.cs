/*
 * Reports an unexpected error with resource messages; the string overload inserts the given text
 * into a formatted template.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Public.Diagnostics
{
    /// <summary>
    /// Occures if an unexpected error happens.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class UnexpectedErrorException : OrgDataException
    {
        /// <summary>
        /// Neither constructor sets it, so it stays 0 unless assigned.
        /// </summary>
        public int ErrorCode { get; set; }

        public UnexpectedErrorException() :
            base(Properties.Resources.Exception_UnexpectedError)
        {
        }

        public UnexpectedErrorException(string message) :
            base(string.Format(Properties.Resources.Exception_UnexpectedErrorWithMessage, message))
        {
        }
    }
}
