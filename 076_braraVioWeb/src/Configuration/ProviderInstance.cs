/*
 * Describes one provider entry, keyed by its required name and with a required path. The
 * parameterless constructor serves the configuration loader; the two-argument one builds an entry
 * in code.
 */
namespace braraVio.Web.Configuration
{
    using System.Configuration;

    public class ProviderInstance : ConfigurationElement
    {
        /// <summary>
        /// As the key, name identifies the entry within its collection.
        /// </summary>
        [ConfigurationProperty("name", IsRequired = true, IsKey = true)]
        public string Name
        {
            get { return (string)this["name"]; }
            set { this["name"] = value; }
        }

        [ConfigurationProperty("path", IsRequired = true)]
        public string Path
        {
            get { return (string)this["path"]; }
            set { this["path"] = value; }
        }

        public ProviderInstance()
        {
        }

        public ProviderInstance(string name, string path)
        {
            Name = name;
            Path = path;
        }
    }
}
