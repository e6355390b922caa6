/*
 * Defines the braraVioWeb configuration section. Every property reads or writes the base indexer
 * under a tag constant. Instance looks up the section through ConfigurationManager on each call
 * and throws when the section is missing. The provider collection is cached in a field after its
 * first read.
 */
namespace braraVio.Web.Configuration
{
    using System;
    using System.Configuration;

    [ConfigurationCollection(typeof(ProviderInstance), AddItemName = "provider", CollectionType = ConfigurationElementCollectionType.BasicMap)]
    public class WebConfigurationSectionHandler : ConfigurationSection
    {
        #region Configuration Tags
        /// <summary>
        /// Instance looks the section up by this name, so it must match the section registered in
        /// the config file.
        /// </summary>
        public const string WebAppSectionTag = "braraVioWeb";
        public const string AdminServiceTag = "adminService";
        public const string AllowLocalTag = "allowLocal";
        public const string ClientsTag = "clients";
        public const string DebugDeviceTypeTag = "debugDeviceType";
        public const string DeviceCapsSettingsTag = "devicecaps";
        public const string ProvidersTag = "providers";
        public const string ServerTimeTag = "servertime";
        public const string ServiceTypeTag = "serviceType";
        public const string WebSessionTag = "webSession";
        #endregion

        /// <summary>
        /// Null until OrgDataProviderInstances is first read, then holds that collection.
        /// </summary>
        private ProviderInstanceCollection _providerInstanceCollection;

        #region Properties

        [ConfigurationProperty(AllowLocalTag, IsRequired = false)]
        public bool AllowLocal
        {
            // With no default declared, an absent allowLocal reads as false.
            get { return (bool)this[AllowLocalTag]; }
            set { this[AllowLocalTag] = value; }
        }

        [ConfigurationProperty(AdminServiceTag, IsRequired = false)]
        public AdminServiceElement AdminService
        {
            get { return (AdminServiceElement)this[AdminServiceTag]; }
            set { this[AdminServiceTag] = value; }
        }

        [ConfigurationProperty(ClientsTag, IsRequired = false)]
        public ClientsCollection Clients
        {
            get { return (ClientsCollection) this[ClientsTag]; }
            set { this[ClientsTag] = value; }
        }

        [ConfigurationProperty(DeviceCapsSettingsTag)]
        public DeviceCapsSettings DeviceCapsSettings
        {
            get { return (DeviceCapsSettings)this[DeviceCapsSettingsTag]; }
            set { this[DeviceCapsSettingsTag] = value; }
        }

        [ConfigurationProperty(DebugDeviceTypeTag, IsDefaultCollection = false)]
        public DebugDeviceType DeviceType
        {
            // Read-only: the debug device type can only come from the config file.
            get { return (DebugDeviceType) this[DebugDeviceTypeTag]; }
        }

        [ConfigurationProperty(ProvidersTag, IsDefaultCollection = false)]
        public ProviderInstanceCollection OrgDataProviderInstances
        {
            get
            {
                // The first read stores the cast result, so later reads skip the indexer lookup
                // and the cast.
                return _providerInstanceCollection ?? (_providerInstanceCollection = (ProviderInstanceCollection) this[ProvidersTag]);
            }
        }

        /// <summary>
        /// An absent serviceType reads as "local".
        /// </summary>
        [ConfigurationProperty(ServiceTypeTag, DefaultValue = "local", IsRequired = false)]
        public string ServiceType
        {
            get { return (string)this[ServiceTypeTag]; }
            set { this[ServiceTypeTag] = value; }
        }

        [ConfigurationProperty(ServerTimeTag, IsRequired = false)]
        public ServerTimeElement ServerTime
        {
            get { return (ServerTimeElement)this[ServerTimeTag]; }
            set { this[ServerTimeTag] = value; }
        }

        [ConfigurationProperty(WebSessionTag)]
        public WebSessionSettings WebSession
        {
            get { return (WebSessionSettings) this[WebSessionTag]; }
            set { this[WebSessionTag] = value; }
        }
        #endregion

        public static WebConfigurationSectionHandler Instance
        {
            get
            {
                // ConfigurationManager caches the loaded section per application domain, so
                // repeated calls return the same object.
                var config = ConfigurationManager.GetSection(WebAppSectionTag);
                if (config == null)
                    throw new NullReferenceException("Section 'braraVioWeb' does not exist in web.config!");

                // If the name is registered with a different handler type, this cast throws
                // InvalidCastException.
                return (WebConfigurationSectionHandler) config;
            }
        }
    }
}
