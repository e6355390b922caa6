/*
 * The library's base exception, which carries an optional MessageKey beside the message. The
 * parameterless and inner-exception-only constructors use the resource default message and set the
 * key to Error_ExceptionInOrgSystem. The constructors that take a message set MessageKey only when
 * a key is passed; otherwise it stays null.
 */
using System;
using System.Runtime.InteropServices;

using braraVio.Common.Properties;

namespace braraVio.Common.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class BraraVioException : Exception
    {
        public string MessageKey { get; set; }

        public BraraVioException() : base(Resources.braraVioException_Message)
        {
            MessageKey = "Error_ExceptionInOrgSystem";
        }

        public BraraVioException(string message) : base(message)
        {
        }

        public BraraVioException(string message, string messageKey) : base(message)
        {
            MessageKey = messageKey;
        }

        public BraraVioException(Exception innerException) : base(Resources.braraVioException_Message, innerException)
        {
            MessageKey = "Error_ExceptionInOrgSystem";
        }

        public BraraVioException(string message, Exception innerException) : base(message, innerException)
        {
        }

        public BraraVioException(string message, string messageKey, Exception innerException) : base(message, innerException)
        {
            MessageKey = messageKey;
        }
    }
}
