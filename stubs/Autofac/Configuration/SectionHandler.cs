// Stand-in for Autofac.Configuration's section handler (3.x XML format, not served): the "autofac"
// section with its <components> and <modules> lists.
using System.Configuration;

namespace Autofac.Configuration
{
    /// <summary>
    /// Unlike Autofac's section, this one declares no defaultAssembly attribute and no files,
    /// parameters, properties or metadata elements. System.Configuration therefore rejects a
    /// section that uses them, and each type name needs its assembly.
    /// </summary>
    public class SectionHandler : ConfigurationSection
    {
        public const string DefaultSectionName = "autofac";

        [ConfigurationProperty("components", IsRequired = false)]
        public ComponentElementCollection Components => (ComponentElementCollection)this["components"];

        [ConfigurationProperty("modules", IsRequired = false)]
        public ModuleElementCollection Modules => (ModuleElementCollection)this["modules"];
    }

    public class ComponentElement : ConfigurationElement
    {
        [ConfigurationProperty("type", IsRequired = true)]
        public string Type => (string)this["type"];

        [ConfigurationProperty("service", IsRequired = false)]
        public string Service => (string)this["service"];

        [ConfigurationProperty("instance-scope", IsRequired = false)]
        public string InstanceScope => (string)this["instance-scope"];
    }

    public class ModuleElement : ConfigurationElement
    {
        [ConfigurationProperty("type", IsRequired = true)]
        public string Type => (string)this["type"];
    }

    [ConfigurationCollection(typeof(ComponentElement), AddItemName = "component", CollectionType = ConfigurationElementCollectionType.BasicMap)]
    public class ComponentElementCollection : ConfigurationElementCollection
    {
        public override ConfigurationElementCollectionType CollectionType => ConfigurationElementCollectionType.BasicMap;

        protected override string ElementName => "component";

        protected override ConfigurationElement CreateNewElement() => new ComponentElement();

        // Components are kept in their order; the same type may stand twice (for two services).
        protected override object GetElementKey(ConfigurationElement element) => element;
    }

    [ConfigurationCollection(typeof(ModuleElement), AddItemName = "module", CollectionType = ConfigurationElementCollectionType.BasicMap)]
    public class ModuleElementCollection : ConfigurationElementCollection
    {
        public override ConfigurationElementCollectionType CollectionType => ConfigurationElementCollectionType.BasicMap;

        protected override string ElementName => "module";

        protected override ConfigurationElement CreateNewElement() => new ModuleElement();

        protected override object GetElementKey(ConfigurationElement element) => element;
    }
}
