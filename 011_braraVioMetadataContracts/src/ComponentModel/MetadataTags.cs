/*
 * String keys for settings and context properties. Most share the "Database.Settings" prefix,
 * which PropertiesTag holds on its own, while CurrentTenantPropertyTag and ContextTag stand
 * outside it. Because they are const, callers compile the values in, so changing a value means
 * rebuilding every consumer.
 */
namespace braraVio.Metadata.Contracts.ComponentModel
{
    /// <summary>
    /// Metadata properties.
    /// </summary>
    public class MetadataTags
    {
        public const string CacheExpirationTag = "Database.Settings.CacheExpiration";

        public const string ConcurrentcyRetriesTag = "Database.Settings.ConcurrencyRetries";

        public const string CurrentTenantPropertyTag = "CurrentTenant";

        public const string CustomerIdTag = "Database.Settings.CustomerId";

        public const string LicenseIdTag = "Database.Settings.LicenseId";

        public const string LicenseNameTag = "Database.Settings.LicenseName";

        /// <summary>
        /// The key text ends in LicensingContextId rather than InstanceId, and lookups match on
        /// this value, not on the member name.
        /// </summary>
        public const string LicensingInstanceIdTag = "Database.Settings.LicensingContextId";

        public const string MasterTenantTag = "Database.Settings.MasterTenant";

        public const string PolicyRestrictionLevelTag = "Database.Settings.PolicyRestrictionLevel";

        public const string SecurityInstanceIdTag = "Database.Settings.SecurityContextId";

        public const string CommentTag = "Database.Settings.Comment";

        public const string StaticTitleTag = "Database.Settings.StaticTitle";

        public const string TitleTag = "Database.Settings.Title";

        public const string ContextTag = "metadataContext";

        /// <summary>
        /// This is the prefix of the keyed settings above it, with no trailing dot.
        /// </summary>
        public const string PropertiesTag = "Database.Settings";

        public const string FallbackCultureTag = "Database.Settings.FallbackCulture";

        public const string InstanceIdTag = "Database.Settings.InstanceId";
    }
}
