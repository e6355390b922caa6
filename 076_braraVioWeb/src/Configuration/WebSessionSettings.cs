/*
 * Session timing settings. sessionTimeout is converted from text such as "00:20:00" to a TimeSpan,
 * and waitForProviderTimeout is a plain int. Neither declares a default, so absent attributes read
 * as TimeSpan.Zero and 0.
 */
namespace braraVio.Web.Configuration
{
    using System;
    using System.Configuration;

    public class WebSessionSettings : ConfigurationElement
    {
        public const string SessionTimeoutTag = "sessionTimeout";
        public const string WaitForProviderTimeoutTag = "waitForProviderTimeout";

        [ConfigurationProperty(SessionTimeoutTag, IsKey = false)]
        public TimeSpan Timeout
        {
            get { return (TimeSpan)this[SessionTimeoutTag]; }
            set { this[SessionTimeoutTag] = value; }
        }

        [ConfigurationProperty(WaitForProviderTimeoutTag, IsKey = false)]
        public int WaitForProviderTimeout
        {
            get { return (int)this[WaitForProviderTimeoutTag]; }
            set { this[WaitForProviderTimeoutTag] = value; }
        }
    }
}
