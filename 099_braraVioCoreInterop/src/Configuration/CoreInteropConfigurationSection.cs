using System.Configuration;

namespace braraVio.Core.Interop.Configuration
{
    /// <summary>
    /// The <c>core.interop</c> section of the program's configuration file.
    /// </summary>
    public class CoreInteropConfigurationSection : ConfigurationSection
    {
        public const string SectionName = "core.interop";

        /// <summary>Returns the section, or null when the configuration file has none.</summary>
        public static CoreInteropConfigurationSection GetSection() =>
            ConfigurationManager.GetSection(SectionName) as CoreInteropConfigurationSection;
    }
}
