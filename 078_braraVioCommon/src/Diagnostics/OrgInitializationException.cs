/*
 * An exception for initialization failures. Its parameterless and inner-only constructors fall
 * back to the same resource message that BraraVioException uses, but it derives from Exception
 * directly.
 */
using System;
using System.Runtime.InteropServices;

using braraVio.Common.Properties;

namespace braraVio.Common.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class OrgInitializationException : Exception
    {
        public OrgInitializationException() : base(Resources.braraVioException_Message)
        {
        }

        public OrgInitializationException(Exception innerEx) : base(Resources.braraVioException_Message, innerEx)
        {
        }

        public OrgInitializationException(string message) : base(message)
        {
        }

        public OrgInitializationException(string message, Exception innerEx) : base(message, innerEx)
        {
        }
    }
}
