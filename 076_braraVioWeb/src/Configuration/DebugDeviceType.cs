/*
 * Wraps one required deviceType attribute. If the element is present without it, the section fails
 * to load with a ConfigurationErrorsException.
 */
namespace braraVio.Web.Configuration
{
    using System.Configuration;

    public class DebugDeviceType : ConfigurationElement
    {
        public const string DeviceTypeTag = "deviceType";

        [ConfigurationProperty(DeviceTypeTag, IsKey = true, IsRequired = true)]
        public string DeviceType
        {
            get { return (string) this[DeviceTypeTag]; }
            set { this[DeviceTypeTag] = value; }
        }
    }
}
