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
            // Throws CultureNotFoundException when the configured name is not a known culture.
            get { return CultureInfo.GetCultureInfo((string) this[ServerTimeZoneTag]); }
            set { this[ServerTimeZoneTag] = value.Name; }
        }

        [ConfigurationProperty(ServerOffsetTag, IsRequired = true, DefaultValue = "1899-12-30 00:00:00")]
        public DateTime ServerOffset
        {
            get
            {
                DateTime t;
                // A value that cannot be parsed yields DateTime.MinValue instead of throwing.
                return !(DateTime.TryParse((string) this[ServerOffsetTag], out t)) ? DateTime.MinValue : t;
            }

            // Stored as UTC in sortable form, so a local value read back through the getter comes
            // out shifted by the local offset.
            set { this[ServerOffsetTag] = value.ToUniversalTime().ToString("s"); }
        }

        [ConfigurationProperty(UseLocalTag, IsRequired = true)]
        public bool UseLocal
        {
            get { return (bool) this[UseLocalTag]; }
            set { this[UseLocalTag] = value; }
        }
    }
}
