/*
 * Exposes a list of IOrgSetting values backed by a private ObservableCollection, which the
 * constructor creates and subscribes to. Count, enumeration and IndexOf read straight from that
 * collection. Load<T> hands the caller an instance of T: it keeps the one the caller already
 * holds, or resolves a new one from a child Autofac lifetime scope of
 * ComponentFactory.CurrentScope and writes it back through the ref parameter.
 */
namespace braraVio.Metadata.Settings
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Collections.Specialized;

    using Autofac;

    using braraVio.Common.ComponentModel;
    using braraVio.Common.Configuration;
    using braraVio.Common.Contracts.Configuration;
    using braraVio.Common.Diagnostics;
    using braraVio.Data.Contracts.Entity;
    using braraVio.Metadata.Public;

    public class MetadataSettings : IMetadataSettings
    {
        private ObservableCollection<IOrgSetting> _settings;

        public IOrgSetting this[int index]
        {
            get
            {
                throw new NotImplementedException();
            }
            set
            {
                throw new NotImplementedException();
            }
        }

        public int Count
        {
            get
            {
                return _settings.Count;
            }
        }

        public bool IsAutoSave { get; set; }

        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the live collection's enumerator, so changing the collection during a foreach
        /// throws InvalidOperationException.
        /// </summary>
        public IEnumerator<IOrgSetting> GetEnumerator()
        {
            return _settings.GetEnumerator();
        }

        /// <summary>
        /// The non-generic IEnumerable path forwards to the typed enumerator, so both kinds of
        /// foreach see the same items.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        public void Add(IOrgSetting item)
        {
            throw new NotImplementedException();
        }
        
        public void Clear()
        {
            throw new NotImplementedException();
        }

        public bool Contains(IOrgSetting item)
        {
            throw new NotImplementedException();
        }

        public void CopyTo(IOrgSetting[] array, int arrayIndex)
        {
            throw new NotImplementedException();
        }

        public int IndexOf(IOrgSetting item)
        {
            // Uses the collection's equality lookup and yields -1 when the item is absent.
            return _settings.IndexOf(item);
        }

        public void Insert(int index, IOrgSetting item)
        {
            throw new NotImplementedException();
        }

        public string Load(IUser user, string nspace, string name)
        {
            return null;
        }

        /// <summary>
        /// If the caller's variable is not null, it is returned as is and the container is not
        /// touched. If it is null, the resolved object is stored back into that variable, so later
        /// calls that pass the same variable get this instance again.
        /// </summary>
        public T Load<T>(IUser user, ref T instance)
            where T : class
        {
            if (instance == null)
            {
                var lifetimeScope = ComponentFactory.CurrentScope.BeginLifetimeScope();
                // Checks the registration before resolving, so a missing type raises
                // ServiceNotRegisteredException with typeof(T) instead of an error from inside
                // Autofac's Resolve.
                if (!lifetimeScope.IsRegistered(typeof(T)))
                {
                    throw new Common.Diagnostics.ServiceNotRegisteredException(typeof(T));
                }

                instance = lifetimeScope.Resolve<T>();
            }
            return instance;
        }

        public bool Remove(IOrgSetting item)
        {
            throw new NotImplementedException();
        }

        public void RemoveAt(int index)
        {
            throw new NotImplementedException();
        }

        public void Save<T>(IUser user, T instance, bool canSaveToSystem = false)
            where T : class
        {
            Guard.ArgumentNotNull(instance, nameof(instance));
        }

        public void SaveChanges()
        {
            throw new NotImplementedException();
        }

        public MetadataSettings()
        {
            // Count, the enumerators and IndexOf all read _settings, so they depend on it being
            // created here first.
            _settings = new ObservableCollection<IOrgSetting>();
            _settings.CollectionChanged += this.SettingsOnCollectionChanged;
        }

        private void SettingsOnCollectionChanged(object sender, NotifyCollectionChangedEventArgs notifyCollectionChangedEventArgs)
        {
        }
    }
}
