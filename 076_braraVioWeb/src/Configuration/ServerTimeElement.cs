namespace braraVio.Web.Configuration
{
    using System;
    using System.Configuration;
    using System.Globalization;

    public class ServerTimeElement : ConfigurationElement
    {
        public const string ServerOffsetTag = "offset";
        public const string ServerTimeZoneTag = "timezone";
        public const string UseLocalTag = "uselocal";

        [ConfigurationProperty(ServerTimeZoneTag, IsRequired = true)]
        public CultureInfo ServerTimeZone
        {
            // The configuration system throws when the configured name is not a known culture.
            get { return (CultureInfo) this[ServerTimeZoneTag]; }
            set { this[ServerTimeZoneTag] = value; }
        }

        [ConfigurationProperty(ServerOffsetTag, IsRequired = true, DefaultValue = "1899-12-30 00:00:00")]
        public DateTime ServerOffset
        {
            get
            {
                // The configuration system converts the stored text; a value that cannot be parsed throws.
                return (DateTime) this[ServerOffsetTag];
            }

            // Stored as UTC, so a local value read back through the getter comes
            // out shifted by the local offset.
            set { this[ServerOffsetTag] = value.ToUniversalTime(); }
        }

        [ConfigurationProperty(UseLocalTag, IsRequired = true)]
        public bool UseLocal
        {
            get { return (bool) this[UseLocalTag]; }
            set { this[UseLocalTag] = value; }
        }
    }
}
