/*
 * Groups desktop and mobile ClientConfiguration elements under one element. An absent child still
 * reads back as an element with defaults, so Mobile.PageSize gives 50.
 */
namespace braraVio.Web.Configuration
{
    using System.Configuration;

    public class ClientsCollection : ConfigurationElement
    {
        [ConfigurationProperty("desktop", IsRequired = false, IsKey = true)]
        public ClientConfiguration Desktop
        {
            get { return (ClientConfiguration)this["desktop"]; }
            set { this["desktop"] = value; }
        }

        [ConfigurationProperty("mobile", IsRequired = false, IsKey = true)]
        public ClientConfiguration Mobile
        {
            get { return (ClientConfiguration)this["mobile"]; }
            set { this["mobile"] = value; }
        }
    }
}
