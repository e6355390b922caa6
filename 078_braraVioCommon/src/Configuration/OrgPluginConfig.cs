/*
 * Maps one plugin entry: a required name that serves as the collection key, a required
 * pluginConfig string, an optional preload flag that defaults to false, and an optional provider.
 * Each constant is the XML attribute name its property reads.
 */
using System.Configuration;

namespace braraVio.Common.Configuration
{
    public class OrgPluginConfig : ConfigurationElement
    {
        #region Constants
        // Constants to address Config-File Confguration Fields.

        public const string PluginConfigurationTag = "pluginConfig";
        public const string NameTag = "name";

        public const string PreloadTag = "preload";

        public const string ProviderTag = "provider";

        #endregion

        #region Properties

        // Propertymap for PlugInConfiguration Content - to be used as serialized string to add to returned configuration object.
        [ConfigurationProperty(PluginConfigurationTag, IsRequired = true)]
        public string PluginConfigString { get { return (string)this[PluginConfigurationTag]; } set { this[PluginConfigurationTag] = value; } }


        /// <summary>
        /// IsKey makes Name the identity the config system uses to match entries.
        /// OrgPluginsConfigCollection also keys plugins by this name.
        /// </summary>
        [ConfigurationProperty(NameTag, IsKey = true, IsRequired = true)]
        public string Name { get { return (string)this[NameTag]; } set { this[NameTag] = value; } }


        /// <summary>
        /// When preload is absent the declared default supplies false, so the bool cast never
        /// receives null.
        /// </summary>
        [ConfigurationProperty(PreloadTag, IsRequired = false, DefaultValue = false)]
        public bool Preload { get { return (bool)this[PreloadTag]; } set { this[PreloadTag] = value; } }

        [ConfigurationProperty(ProviderTag, IsRequired = false)]
        public string Provider { get { return (string)this[ProviderTag]; } set { this[ProviderTag] = value; } }

        #endregion
    }
}
