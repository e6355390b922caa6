/*
 * Reads a configuration collection whose entries each carry a required type attribute, and keys
 * every entry by that type name. Because the collection uses an add/remove/clear map, remove
 * entries in the config name a module by its type string, and lookups through the string indexer
 * match that same text.
 */
using System.Configuration;

namespace braraVio.Common.Configuration
{
    public class IoCModuleElement : ConfigurationElement
    {
        public const string TypeTag = "type";

        [ConfigurationProperty(TypeTag, IsRequired = true)]
        public string TypeName { get => (string) this[TypeTag]; set => this[TypeTag] = value; }
    }

    [ConfigurationCollection(typeof(OrgPluginConfig), AddItemName = "add", CollectionType = ConfigurationElementCollectionType.AddRemoveClearMap)]
    public class IoCModulesSection : ConfigurationElementCollection
    {
        #region Indexer

        public IoCModuleElement this[int index] => (IoCModuleElement)BaseGet(index);

        /// <summary>
        /// Hides the base string indexer so callers get the typed element. BaseGet returns null for
        /// an unknown key, so the result is null rather than an exception.
        /// </summary>
        public new IoCModuleElement this[string key] => (IoCModuleElement)BaseGet(key);

        #endregion

        #region CollectionType

        public override ConfigurationElementCollectionType CollectionType =>
            ConfigurationElementCollectionType.AddRemoveClearMap;

        #endregion
        #region Methods

        public void Add(IoCModuleElement item)
        {
            BaseAdd(item);
        }

        protected override ConfigurationElement CreateNewElement()
        {
            return new IoCModuleElement();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            // TypeName is the key the config system uses to match remove entries and to look up
            // elements.
            return ((IoCModuleElement)element).TypeName;
        }

        #endregion
    }
}
