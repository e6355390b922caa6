using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Public;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Configuration;

namespace braraVio.Metadata.Configuration
{
    public class MetadataSettings : IMetadataSettings
    {
        private readonly ObservableCollection<IOrgSetting> _settings = new ObservableCollection<IOrgSetting>();
        /// <summary>
        ///	Gets or sets the element at the specified index.
        /// </summary>
        /// <param name="index"></param>
        /// <returns>The element at the specified index.</returns>
        public IOrgSetting this[int index]
        {
            // Positional access is not supported; items are reached only by enumeration or
            // IndexOf.
            get { throw new System.NotSupportedException(); }
            set { throw new System.NotSupportedException(); }
        }
        /// <summary>
        ///	Gets the number of elements actually contained in the <see cref = "T:System.Collections.Generic.ICollection`1" />.
        /// </summary>
        /// <returns>The number of elements actually contained in the <see cref = "T:System.Collections.Generic.ICollection`1" />.</returns>
        public int Count
        {
            get { return _settings.Count; }
        }
        /// <summary>
        ///	Gets a value indicating whether this instance is auto save.
        /// </summary>
        /// <value>
        ///	<c>true</c> if this instance is auto save; otherwise, <c>false</c>.
        /// </value>
        public bool IsAutoSave { get; set; }
        /// <summary>
        ///	Gets a value indicating whether the <see cref = "T:System.Collections.Generic.ICollection`1" /> is read-only.
        /// </summary>
        /// <returns>
        ///	true if the <see cref = "T:System.Collections.Generic.ICollection`1" /> is read-only; otherwise, false.
        /// </returns>
        public bool IsReadOnly
        {
            get { return false; }
        }
        public IEnumerator<IOrgSetting> GetEnumerator()
        {
            return ((IEnumerable<IOrgSetting>)_settings).GetEnumerator();
        }
        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
        public void Add(IOrgSetting item)
        {
            throw new System.NotSupportedException();
        }
        public void Clear()
        {
            throw new System.NotSupportedException();
        }
        public bool Contains(IOrgSetting item)
        {
            throw new System.NotSupportedException();
        }
        public void CopyTo(IOrgSetting[] array, int arrayIndex)
        {
            throw new System.NotSupportedException();
        }
        public int IndexOf(IOrgSetting item)
        {
            return _settings.IndexOf(item);
        }
        public void Insert(int index, IOrgSetting item)
        {
            throw new System.NotSupportedException();
        }
        public string Load(IUser user, string nspace, string name)
        {
            return null;
        }
        public T Load<T>(IUser user, ref T instance) where T : class
        {
            // An instance passed in is returned as is; only a null reference is filled from the
            // container and written back through ref.
            if (instance == null)
            {
                // A child lifetime scope of the current scope is started, and the resolved object
                // comes from it.
                var scope = ComponentFactory.CurrentScope.BeginLifetimeScope();
                // An unregistered type is reported as a missing service instead of the container's
                // resolution error.
                if (!scope.IsRegistered<T>())
                    throw new ServiceNotRegisteredException(typeof(T));
                instance = scope.Resolve<T>();
            }
            return instance;
        }
        public bool Remove(IOrgSetting item)
        {
            throw new System.NotSupportedException();
        }
        public void RemoveAt(int index)
        {
            throw new System.NotSupportedException();
        }
        public void Save<T>(IUser user, T instance, bool canSaveToSystem = false) where T : class
        {
            // Only the null check runs; a null instance throws, anything else returns with nothing
            // stored.
            Guard.ArgumentNotNull(instance, "instance");
        }
        public void SaveChanges()
        {
            throw new System.NotSupportedException();
        }
        public MetadataSettings()
        {
            _settings.CollectionChanged += new NotifyCollectionChangedEventHandler(SettingsOnCollectionChanged);
        }

        private void SettingsOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs notifyCollectionChangedEventArgs)
        {
        }
    }
}
