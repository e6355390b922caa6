// Stand-in for Telerik's persistence framework: elements marked with PersistenceManager.StorageId
// are kept in one storage; the manager saves an element's properties to a stream (and loads them
// back) through the custom property provider that is registered for its type, and the isolated
// storage provider keeps every element of the storage in the user's isolated storage. The stream
// is XML: <Properties><Property Name="...">value as XML</Property></Properties>.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using System.Linq;
using System.Windows;
using System.Xml.Linq;
using System.Xml.Serialization;
using Telerik.Windows.Persistence.Services;
using Telerik.Windows.PersistenceFramework;

namespace Telerik.Windows.Persistence
{
    public class PersistenceManager
    {
        public static readonly DependencyProperty StorageIdProperty = DependencyProperty.RegisterAttached("StorageId", typeof(string), typeof(PersistenceManager),
            new PropertyMetadata(null, (d, e) => Storage.Set((string)e.NewValue, d)));

        private static readonly ObjectStorage Storage = new ObjectStorage();

        public static string GetStorageId(DependencyObject element) => (string)element.GetValue(StorageIdProperty);
        public static void SetStorageId(DependencyObject element, string value) => element.SetValue(StorageIdProperty, value);

        public static ObjectStorage GetStorage() => Storage;

        public Stream Save(object obj)
        {
            var stream = new MemoryStream();
            var provider = ServiceProvider.CustomPropertyProviderFor(obj?.GetType());
            // Without a registered custom property provider the stream stays empty, unlike
            // Telerik's persistence manager, which also saves an element's own properties without
            // one.
            if (provider == null) return stream;
            var properties = new XElement("Properties", provider.GetCustomProperties().Select(info =>
            {
                var value = provider.ProvideValue(info, obj);
                var text = new StringWriter();
                if (value != null) new XmlSerializer(info.PropertyType).Serialize(text, value);
                return new XElement("Property", new XAttribute("Name", info.Name), value == null ? null : XElement.Parse(text.ToString()));
            }));
            properties.Save(stream);
            stream.Position = 0;
            return stream;
        }

        public void Load(object obj, Stream stream)
        {
            var provider = ServiceProvider.CustomPropertyProviderFor(obj?.GetType());
            if (provider == null || stream.Length == 0) return;
            var properties = XElement.Load(stream);
            foreach (var info in provider.GetCustomProperties())
            {
                var value = properties.Elements("Property").FirstOrDefault(p => (string)p.Attribute("Name") == info.Name)?.Elements().FirstOrDefault();
                if (value != null) provider.RestoreValue(info, obj, new XmlSerializer(info.PropertyType).Deserialize(value.CreateReader()));
            }
        }
    }
}

namespace Telerik.Windows.PersistenceFramework
{
    /// <summary>The elements that carry a storage ID, by that ID.</summary>
    public class ObjectStorage
    {
        private readonly Dictionary<string, WeakReference> _elements = new Dictionary<string, WeakReference>();

        internal void Set(string id, object element) { if (id != null) _elements[id] = new WeakReference(element); }

        public IEnumerable<string> Keys => _elements.Where(e => e.Value.IsAlive).Select(e => e.Key).ToList();

        public object GetElement(string id) => _elements.TryGetValue(id, out var element) ? element.Target : null;
    }
}

namespace Telerik.Windows.Persistence.Services
{
    public class CustomPropertyInfo
    {
        public CustomPropertyInfo(string name, Type propertyType) { Name = name; PropertyType = propertyType; }
        public string Name { get; }
        public Type PropertyType { get; }
    }

    /// <summary>Tells the persistence framework which properties of a type to keep, and reads and restores them.</summary>
    public interface ICustomPropertyProvider
    {
        CustomPropertyInfo[] GetCustomProperties();
        object ProvideValue(CustomPropertyInfo customPropertyInfo, object context);
        void RestoreValue(CustomPropertyInfo customPropertyInfo, object context, object value);
    }

    public static class ServiceProvider
    {
        private static readonly Dictionary<Type, object> Providers = new Dictionary<Type, object>();

        public static void RegisterPersistenceProvider<T>(Type type, T provider) => Providers[type] = provider;

        internal static ICustomPropertyProvider CustomPropertyProviderFor(Type type)
        {
            for (; type != null; type = type.BaseType)
                if (Providers.TryGetValue(type, out var provider) && provider is ICustomPropertyProvider custom) return custom;
            return null;
        }
    }
}

namespace Telerik.Windows.Persistence.Storage
{
    /// <summary>Keeps every element of the persistence storage in the user's isolated storage, one file each.</summary>
    public class IsolatedStorageProvider
    {
        private static IsolatedStorageFile Store => IsolatedStorageFile.GetUserStoreForAssembly();

        public void SaveToStorage()
        {
            var manager = new PersistenceManager();
            foreach (var id in PersistenceManager.GetStorage().Keys)
            {
                using (var data = manager.Save(PersistenceManager.GetStorage().GetElement(id)))
                using (var file = new IsolatedStorageFileStream(FileName(id), FileMode.Create, Store))
                    data.CopyTo(file);
            }
        }

        public void LoadFromStorage()
        {
            var manager = new PersistenceManager();
            foreach (var id in PersistenceManager.GetStorage().Keys)
            {
                if (!Store.FileExists(FileName(id))) continue;
                using (var file = new IsolatedStorageFileStream(FileName(id), FileMode.Open, Store))
                    manager.Load(PersistenceManager.GetStorage().GetElement(id), file);
            }
        }

        private static string FileName(string id) => "Telerik_" + id + ".xml";
    }
}
