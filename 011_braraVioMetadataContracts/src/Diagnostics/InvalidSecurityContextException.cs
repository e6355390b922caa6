/*
 * Exception tagged with an InvalidSecurityContextReason, which is fixed at construction and cannot
 * change afterwards. It derives directly from System.Exception and carries a fixed COM Guid.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Metadata.Contracts.Diagnostics
{
    [ComVisible(true)]
    [Guid("D372B86B-1C93-4076-9825-EF7E20A2CBCC")]
    public class InvalidSecurityContextException : Exception
    {
        public InvalidSecurityContextReason Reason { get; }

        /// <summary>
        /// Without a message argument, the base supplies its default message.
        /// </summary>
        public InvalidSecurityContextException(InvalidSecurityContextReason reason)
        {
            Reason = reason;
        }

        public InvalidSecurityContextException(InvalidSecurityContextReason reason, string message) : base(message)
        {
            Reason = reason;
        }
    }
}
