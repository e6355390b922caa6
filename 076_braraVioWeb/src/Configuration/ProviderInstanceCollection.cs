/*
 * Exposes a named collection of provider entries from a configuration section, with an optional
 * "default" attribute naming the one to use. The configuration system builds each child through
 * CreateNewElement and files it under the key from GetElementKey, the entry's Name. Every lookup,
 * add and remove goes through that key or an index, and the results are cast to ProviderInstance.
 */
using System.Configuration;
using braraVio.OrgDataFacade;
using braraVio.Web.Administration.Contracts;
using braraVio.Web.Public;

namespace braraVio.Web.Configuration
{
    public class ProviderInstanceCollection : ConfigurationElementCollection
    {
        public ProviderInstance this[int index]
        {
            get { return (ProviderInstance)BaseGet(index); }
            set
            {
                // Removing the current entry first makes the setter replace the slot; otherwise
                // the old entry would shift to index + 1.
                if (BaseGet(index) != null)
                {
                    BaseRemoveAt(index);
                }
                BaseAdd(index, value);
            }
        }

        new public ProviderInstance this[string name]
        {
            get { return (ProviderInstance)BaseGet(name); }
        }

        new public string AddElementName
        {
            get { return base.AddElementName; }
            set { base.AddElementName = value; }
        }

        new public string ClearElementName
        {
            get { return base.ClearElementName; }
            set { base.ClearElementName = value; }
        }

        new public int Count
        {
            get { return base.Count; }
        }

        [ConfigurationProperty("default", IsRequired = false)]
        public string DefaultProvider
        {
            // The stored name is not checked against the entries in this collection.
            get { return (string)base["default"]; }
            set { base["default"] = value; }
        }


        new public string RemoveElementName
        {
            get { return base.RemoveElementName; }
            set { base.RemoveElementName = value; }
        }

        public void Add(ProviderInstance item)
        {
            BaseAdd(item);
        }


        public void Clear()
        {
            BaseClear();
        }

        protected override ConfigurationElement CreateNewElement()
        {
            return new ProviderInstance();
        }

        protected override object GetElementKey(ConfigurationElement element)
        {
            // Name is the key, so Remove and the string indexer find entries by name, not by
            // object identity.
            return ((ProviderInstance)element).Name;
        }

        public int IndexOf(ProviderInstance orgDataProviderInstance)
        {
            return BaseIndexOf(orgDataProviderInstance);
        }
        public void Remove(ProviderInstance item)
        {
            BaseRemove(item.Name);
        }

        public void RemoveAt(int index)
        {
            BaseRemoveAt(index);
        }




        public override ConfigurationElementCollectionType CollectionType
        {
            // This type lets the section use add, remove and clear child elements.
            get { return ConfigurationElementCollectionType.AddRemoveClearMap; }
        }


    }

}
