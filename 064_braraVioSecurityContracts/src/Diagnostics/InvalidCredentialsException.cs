/*
 * A security exception that carries an InvalidCredentialReason along with its message. The four
 * reason constructors start the message with the shared invalid-credentials resource text, then
 * add any caller text after it or chain the inner exception. The reason survives serialization
 * through the GetObjectData override and the matching serialization constructor.
 */
using braraVio.Data.Contracts.ComponentModel;
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using braraVio.Data.Messages;

namespace braraVio.Security.Contracts.Diagnostics
{
    [ComVisible(true)]
    [Guid("D89D0745-A3E5-4E18-98B1-C6FC8C3BCF5B")]
    [Serializable()]
    public class InvalidCredentialsException: SecurityException
    {
        public InvalidCredentialReason Reason { get; set; }

        public InvalidCredentialsException(InvalidCredentialReason reason) : base(Resources.Error_InvalidCredentials)
        {
            Reason = reason;
        }

        /// <summary>
        /// The caller's message goes after a line break, so the resource text stays first, and a
        /// null message leaves only a trailing newline.
        /// </summary>
        public InvalidCredentialsException(InvalidCredentialReason reason, string message) : base(Resources.Error_InvalidCredentials + Environment.NewLine + message)
        {
            Reason = reason;
        }

        public InvalidCredentialsException(InvalidCredentialReason reason, Exception innerException) : base(Resources.Error_InvalidCredentials, innerException)
        {
            Reason = reason;
        }

        public InvalidCredentialsException(InvalidCredentialReason reason, string message, Exception innerException) : base(Resources.Error_InvalidCredentials + Environment.NewLine + message, innerException)
        {
            Reason = reason;
        }

        public InvalidCredentialsException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            // GetObjectData writes the reason as an int under the key "Reason", so this read must
            // keep the same key and type.
            Reason = (InvalidCredentialReason)info.GetValue("Reason", typeof(int));
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("Reason", (int)Reason);
        }

    }
}
