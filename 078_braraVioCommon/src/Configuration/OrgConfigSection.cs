/*
 * Maps a configuration section that holds IoC module entries, storage settings and plugin
 * configurations, and finds such a section in the application config. GetSection tries the current
 * group name first and the older group and section names second. It logs which path it read, or
 * logs a warning and returns null when neither path exists.
 */
using System.Configuration;
using log4net;
using braraVio.Common.Diagnostics;

namespace braraVio.Common.Configuration
{
    public class OrgConfigSection : ConfigurationSection
    {
        #region Static fields and constants

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(OrgConfigSection));
        public const string ConfigGroupTag = "braraVio";
        public const string ConfigSectionTag = "common";

        public const string ConfigGroupTagOld = "braraVioGroup";
        public const string ConfigSectionTagOld = "braraVio";

        public const string IocModulesTag = "iocModules";
        public const string PluginsCollectionTag = "pluginConfigurations";
        public const string SettingsConfigurationName = "settings";
        #endregion

        #region Properties

        // Properties.

        [ConfigurationProperty(IocModulesTag)]
        public IoCModulesSection IoCModulesCollection
        {
            get => (IoCModulesSection) base[IocModulesTag];
            set => base[IocModulesTag] = value;
        }

        [ConfigurationProperty(SettingsConfigurationName)]
        public OrgConfigSettings SettingsConfig
        {
            get => (OrgConfigSettings) base[SettingsConfigurationName];
            set => base[SettingsConfigurationName] = value;
        }
        
        [ConfigurationProperty(PluginsCollectionTag)]
        public OrgPluginsConfigCollection PluginsCollection
        {
            get => (OrgPluginsConfigCollection)base[PluginsCollectionTag];
            set => base[PluginsCollectionTag] = value;
        }
        #endregion

        #region Statics

        /// <summary>
        /// With no subsection it tries braraVio/common and then braraVioGroup/braraVio. With
        /// subsection "x" it tries braraVio/x and then braraVioGroup/x. The result is typed only as
        /// ConfigurationSection, so callers cast it to the handler type the config declares.
        /// </summary>
        public static ConfigurationSection GetSection(string subsection = null)
        {
            string uri;

            // An empty string counts as no subsection, just as null does.
            if (string.IsNullOrEmpty(subsection))
            {
                uri = $"{ConfigGroupTag}/{ConfigSectionTag}";
                // The type pattern also rejects a section whose handler yields a
                // non-ConfigurationSection object, and that case falls through to the older path.
                if (ConfigurationManager.GetSection(uri) is ConfigurationSection config)
                {
                    _logger.Debug($"Configuration is read from '{uri}'");
                    return config;
                }

                uri = $"{ConfigGroupTagOld}/{ConfigSectionTagOld}";
                if (ConfigurationManager.GetSection(uri) is ConfigurationSection configOld)
                {
                    _logger.Debug($"Configuration is read from '{uri}'");
                    return configOld;
                }
            }
            else
            {
                uri = $"{ConfigGroupTag}/{subsection}";
                if (ConfigurationManager.GetSection(uri) is ConfigurationSection config)
                {
                    _logger.Debug($"Configuration is read from '{uri}'");
                    return config;
                }

                uri = $"{ConfigGroupTagOld}/{subsection}";
                if (ConfigurationManager.GetSection(uri) is ConfigurationSection configOld)
                {
                    _logger.Debug($"Configuration is read from '{uri}'");
                    return configOld;
                }
            }

            // At this point uri holds the last path tried, which is always the older-group form,
            // for example 'braraVioGroup/x'.
            _logger.Warn($"Configuration section '{uri}' does not exist");
            return null;
        }
        #endregion
    }
}
