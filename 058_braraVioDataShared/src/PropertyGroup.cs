/*
 * Holds a named group of DataProperty items and marks itself modified when any item changes. The
 * items live in a lazily created ObservableCollection. Its CollectionChanged handler subscribes to
 * items as they are added and unsubscribes them on removal, so an item's PropertyChanged sets the
 * group's IsModified. Add merges by case-insensitive name and updates an existing item instead of
 * adding a second one. Properties exposes the same collection through the contract, and the
 * indexer finds items by position, name or ObjectId.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using Newtonsoft.Json;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts.Entity;

namespace braraVio.Data.Shared
{
    public class PropertyGroup : BaseWithModificationInfo, IPropertyGroup
    {
        private string _comment;
        private bool _isBuiltIn;
        private ObservableCollection<DataProperty> _propertyInstances;

        /// <summary>
        /// An int key is a position, and an out-of-range index throws from the collection. A string
        /// key matches Name case-sensitively, unlike Add and Remove. A Guid key matches ObjectId,
        /// and any other key type returns null.
        /// </summary>
        public IDataProperty this[object key]
        {
            get
            {
                // A missing or empty collection returns null for every key, so index 0 on an empty
                // group gives null rather than an exception.
                if (_propertyInstances == null || _propertyInstances.Count == 0) return null;

                switch (key)
                {
                    case int i:
                        return _propertyInstances[i];
                    case string s:
                        return _propertyInstances.FirstOrDefault(p => p.Name == s);
                    case Guid id:
                        return _propertyInstances.FirstOrDefault(p => p.ObjectId == id);
                }

                return null;
            }
        }

        #region IPropertyGroup Members

        public string Comment
        {
            get { return _comment; }
            set { SetPropertyValue(ref _comment, value); }
        }

        public bool IsBuiltIn
        {
            get { return _isBuiltIn; }
            set { SetPropertyValue(ref _isBuiltIn, value); }
        }

        public IEnumerable<IDataProperty> Properties
        {
            get { return PropertyInstances; }
        }

        [JsonIgnore]
        public ICollection<DataProperty> PropertyInstances
        {
            get
            {
                if (_propertyInstances != null)
                    return _propertyInstances;

                // The collection is created on first read and the handler is attached once, so
                // even reading from an empty group allocates it.
                _propertyInstances = new ObservableCollection<DataProperty>();
                _propertyInstances.CollectionChanged += OnCollectionChanged;
                return _propertyInstances;
            }

            set
            {
                // The existing collection and its handler are kept and cleared in place, and a
                // null value leaves an empty collection rather than null.
                _propertyInstances?.Clear();

                if (value == null)
                    return;

                if (_propertyInstances == null)
                {
                    _propertyInstances = new ObservableCollection<DataProperty>();
                    _propertyInstances.CollectionChanged += OnCollectionChanged;
                }

                foreach (var p in value)
                {
                    p.PropertyChanged += DataPropertyOnPropertyChanged;
                    _propertyInstances.Add(p);
                }
            }
        }

        private void OnCollectionChanged(object sender, NotifyCollectionChangedEventArgs args)
        {
            // Only Add and Remove are handled; Replace, Move and Reset change no subscriptions.
            switch (args.Action)
            {
                case NotifyCollectionChangedAction.Add:
                    foreach (var dp in args.NewItems.OfType<DataProperty>())
                    {
                        dp.PropertyChanged += DataPropertyOnPropertyChanged;
                    }
                    break;
                case NotifyCollectionChangedAction.Remove:
                    foreach (var dp in args.OldItems.OfType<DataProperty>())
                    {
                        dp.PropertyChanged -= DataPropertyOnPropertyChanged;
                    }
                    break;
            }
        }

        private void DataPropertyOnPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // This only sticks if the group is tracked, because the IsModified setter ignores
            // writes otherwise.
            IsModified = true;
        }

        #endregion

        #region Public Methods

        public IDataProperty Add(IDataProperty property)
        {
            DataProperty realProperty = Guard.ArgumentIsOfType<DataProperty>(property);
            // Names are compared ignoring case in the invariant culture, so adding "Email" when
            // "EMAIL" exists updates and returns that existing item.
            DataProperty existing = PropertyInstances.FirstOrDefault(p => p.Name.Equals(realProperty.Name, StringComparison.InvariantCultureIgnoreCase));

            if (existing != null)
            {
                // Only IsBuiltIn, IsHidden and Value are copied onto the existing item. The
                // argument's Comment and other fields are dropped, and the argument itself is not
                // added.
                existing.IsBuiltIn = realProperty.IsBuiltIn;
                existing.IsHidden = realProperty.IsHidden;
                existing.Value = realProperty.Value;
                return existing;
            }

            // Setting ReferenceObjectId to this group's ObjectId links the new item to the group.
            realProperty.ReferenceObjectId = ObjectId;
            PropertyInstances.Add(realProperty);
            return realProperty;
        }

        public IDataProperty Add(string name, object value)
        {
            return Add(new DataProperty(ObjectId, name, value));
        }

        public override object Clone()
        {
            PropertyGroup clone = (PropertyGroup)base.Clone();

            clone._comment = _comment;
            clone._isBuiltIn = _isBuiltIn;

            if (_propertyInstances != null && _propertyInstances.Any())
            {
                // The clone gets its own collection holding the same DataProperty objects, so the
                // items are shared. That new collection has no CollectionChanged handler attached.
                clone._propertyInstances = new ObservableCollection<DataProperty>(_propertyInstances);
            }

            return clone;
        }

        public bool Remove(IDataProperty property)
        {
            DataProperty remove = PropertyInstances.FirstOrDefault(p => p.Name.Equals(property.Name, StringComparison.InvariantCultureIgnoreCase));
            // Returns true when no item matches as well as when one is removed. The removal raises
            // a Remove action, which unsubscribes the item.
            return remove == null || PropertyInstances.Remove(remove);
        }

        #endregion

        #region Ctors

        public PropertyGroup(bool isBuiltIn = false)
            : this(Guid.NewGuid(), isBuiltIn)
        {
        }

        public PropertyGroup(Guid objectId, bool isBuiltIn = false)
            : base(objectId)
        {
            _isBuiltIn = isBuiltIn;
        }

        public PropertyGroup(Guid objectId, string groupName, bool isBuiltIn = false)
            : this(objectId, isBuiltIn)
        {
            // The name is written to the field directly, so it raises no notification.
            _name = groupName;
        }

        #endregion
    }
}
