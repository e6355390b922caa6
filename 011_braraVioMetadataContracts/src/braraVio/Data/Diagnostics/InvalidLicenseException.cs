/*
 * Serializable data exception that carries an InvalidCredentialReason. Each constructor first
 * passes any message or inner exception to the base and then assigns Reason. Serialization
 * round-trips the reason by writing it as an int under the "Reason" key and reading that key back
 * in the serialization constructor.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;

namespace braraVio.Data.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class InvalidLicenseException : OrgDataException
    {
        #region Properties

        public InvalidCredentialReason Reason { get; set; }

        #endregion

        #region Overridden members

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            Guard.ArgumentNotNull(info, nameof(info));

            base.GetObjectData(info, context);
            // The enum is stored as an int, so a reason such as value 2 is written as 2 and cast
            // back on read.
            info.AddValue("Reason", (int) Reason);
        }
        #endregion

        #region Constructors
        public InvalidLicenseException(InvalidCredentialReason reason) : base()
        {
            Reason = reason;
        }

        public InvalidLicenseException(InvalidCredentialReason reason, string message) : base(message)
        {
            Reason = reason;
        }

        public InvalidLicenseException(InvalidCredentialReason reason, Exception innerException) : base(innerException)
        {
            Reason = reason;
        }

        public InvalidLicenseException(InvalidCredentialReason reason, string message, Exception innerException)
            : base(message, innerException)
        {
            Reason = reason;
        }

        public InvalidLicenseException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            Guard.ArgumentNotNull(info, nameof(info));

            // This key must match the one written in GetObjectData, because GetInt32 throws when
            // the name is missing. An int with no matching member still casts without error.
            Reason = (InvalidCredentialReason)info.GetInt32("Reason");
        }

        #endregion
    }
}
