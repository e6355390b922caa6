/*
 * Holds an optional license string and a userAgentServiceUrl that the configuration system
 * converts from attribute text to a Uri. Both keys come from the tag constants, so renaming an
 * attribute means changing only the constant.
 */
namespace braraVio.Web.Configuration
{
    using System;
    using System.Configuration;

    public class DeviceCapsSettings : ConfigurationElement
    {
        public const string LicenseTag = "license";

        public const string UserAgentServiceUrlTag = "userAgentServiceUrl";

        [ConfigurationProperty(LicenseTag, IsKey = false, IsRequired = false)]
        public string License
        {
            get { return (string)this[LicenseTag]; }
            set { this[LicenseTag] = value; }
        }

        [ConfigurationProperty(UserAgentServiceUrlTag, IsKey = false, IsRequired = false)]
        public Uri UserAgentServiceUrl
        {
            get { return (Uri)this[UserAgentServiceUrlTag]; }
            set { this[UserAgentServiceUrlTag] = value; }
        }
    }
}
