/*
 * A collection of plugin entries, written as plugin elements in the config and keyed by each
 * entry's Name. Add, remove and clear entries therefore address plugins by name, and the string
 * indexer returns null for a name that isn't present.
 */
using System.Configuration;

using log4net;

namespace braraVio.Common.Configuration
{
    [ConfigurationCollection(typeof(OrgPluginConfig), AddItemName = "plugin",
        CollectionType = ConfigurationElementCollectionType.AddRemoveClearMap)]
    public class OrgPluginsConfigCollection : ConfigurationElementCollection
    {
        #region Indexer

        public OrgPluginConfig this[int index] => (OrgPluginConfig)BaseGet(index);

        public new OrgPluginConfig this[string key] => (OrgPluginConfig)BaseGet(key);

        #endregion

        #region Methods

        public void Add(OrgPluginConfig item)
        {
            BaseAdd(item);
        }
        #endregion

        #region CollectionType

        public override ConfigurationElementCollectionType CollectionType =>
            ConfigurationElementCollectionType.AddRemoveClearMap;

        #endregion

        protected override ConfigurationElement CreateNewElement()
        {
            return new OrgPluginConfig();
        }

        /// <summary>
        /// The element-name overload creates an entry whose Name is already set to that element
        /// name.
        /// </summary>
        protected override ConfigurationElement CreateNewElement(string elementName)
        {
            return new OrgPluginConfig
                   {
                       Name = elementName
                   };
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            // Entries with the same name share a key, so the config system treats them as the same
            // plugin.
            return ((OrgPluginConfig)element).Name;
        }
    }
}
