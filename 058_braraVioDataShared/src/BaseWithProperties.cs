/*
 * Base entity that carries a group of named properties, which the derived class loads on first use
 * and which is created empty when that load returns nothing. Property names are matched ignoring
 * case, so adding a name that already exists updates that property instead of adding a second one.
 * Clone copies the group through its own Clone, and ClearIsModified clears the group before the
 * base state.
 */
namespace braraVio.Data.Shared {
    using System;
    using System.Linq;

    using Newtonsoft.Json;

    using braraVio.Common.Diagnostics;

    using braraVio.Data.Contracts.Entity;

    public abstract class BaseWithProperties : BaseWithModificationInfo, IEntityWithProperties {
        #region Properties

        /// <summary>
        /// Gets the name of the property group for the component.
        /// </summary>
        /// <value>The group name.</value>
        [JsonIgnore]
        public abstract String GroupName { get; }

        /// <summary>
        /// Loads the property group.
        /// </summary>
        /// <returns>IPropertyGroup.</returns>
        protected abstract IPropertyGroup LoadPropertyGroup();

        /// <summary>
        /// Filled by PropertyGroupInstance, either through its setter or after the first load that
        /// returns a group; null means not yet loaded or nothing to load.
        /// </summary>
        private PropertyGroup _propertyGroupInstance;

        /// <inheritdoc />
        [JsonIgnore]
        public virtual Boolean HasProperties { get { return _propertyGroupInstance != null; } }

        /// <inheritdoc />
        [JsonIgnore]
        public virtual Boolean IsNew { get { return UniqueId == 0; } }

        /// <inheritdoc />
        [JsonIgnore]
        public IDataProperties Properties { get { throw new NotSupportedException(); } }

        /// <inheritdoc />
        public virtual IPropertyGroup PropertyGroup { get { return PropertyGroupInstance; } }

        /// <inheritdoc />
        [JsonIgnore]
        public virtual PropertyGroup PropertyGroupInstance {
            get {
                if (_propertyGroupInstance != null) { return _propertyGroupInstance; }
                // LoadPropertyGroup must return a PropertyGroup or null, since any other
                // IPropertyGroup type fails the cast. A null result is not cached, so the load
                // runs again on the next read.
                _propertyGroupInstance = (PropertyGroup)LoadPropertyGroup();
                return _propertyGroupInstance;
            }
            set { _propertyGroupInstance = value; }
        }
        #endregion

        #region Methods

        #region Private Members

        /// <summary>
        /// Provides the property collection.
        /// </summary>
        private void ProvidePropertyGroup() {
            // Reading PropertyGroupInstance tries the load first. An empty group for this object's
            // id and group name is created only when that load yields null.
            if (PropertyGroupInstance != null) { return; }
            PropertyGroupInstance = new PropertyGroup(ObjectId, GroupName, false);
        }

        #endregion

        /// <inheritdoc />
        public virtual IDataProperty AddProperty(IDataProperty property) {
            var dataProperty = Guard.ArgumentIsOfType<DataProperty>(property);
            ProvidePropertyGroup();
            // The match ignores case. Adding "color" when "Color" exists overwrites Color's types
            // and value and returns that existing object with its original name; the passed
            // property is not added.
            var pr = PropertyGroupInstance.PropertyInstances.FirstOrDefault(p => p.Name.Equals(property.Name, StringComparison.OrdinalIgnoreCase));
            if (pr != null) {
                pr.PropertyType = property.PropertyType;
                pr.SystemType = property.SystemType;
                pr.Value = property.Value;
                return pr;
            }
            // Only a newly added property is tied to this entity's id, which
            // RemoveProperty(IDataProperty) checks.
            dataProperty.ReferenceObjectId = ObjectId;
            PropertyGroupInstance.PropertyInstances.Add(dataProperty);
            return dataProperty;
        }

        /// <inheritdoc />
        public virtual IDataProperty AddProperty(String name, Object value) {
            // A new property carries the value; AddProperty(IDataProperty) provides the group and
            // copies the value onto an existing property with the same name.
            var dataProperty = new DataProperty(ObjectId, name, value);
            return AddProperty(dataProperty);
        }

        /// <inheritdoc />
        public override void ClearIsModified() {
            // Loads the property group if it is not yet loaded; a null group has nothing to clear.
            PropertyGroupInstance?.ClearIsModified();
            base.ClearIsModified();
        }

        /// <inheritdoc />
        public virtual void ClearProperties() {
            // Reading the accessor may load the group first; a null group leaves nothing to clear.
            PropertyGroupInstance?.PropertyInstances.Clear();
        }

        /// <inheritdoc />
        public override Object Clone() {
            var entity = (BaseWithProperties)base.Clone();
            // A group that was never loaded stays null in the clone, which then loads its own on
            // first read. A Clone result that is not a PropertyGroup also gives null.
            entity._propertyGroupInstance = _propertyGroupInstance?.Clone() as PropertyGroup;
            return entity;
        }

        /// <inheritdoc />
        public virtual void RemoveProperty(IDataProperty property) {
            // Throws when the property is tied to another entity. Removal then goes by name, so it
            // takes the first property with that name ignoring case, which need not be this same
            // object.
            if (property.ReferenceObjectId != ObjectId) { throw new ArgumentException("The property does not belong to the current collection."); }
            RemoveProperty(property.Name);
        }

        /// <inheritdoc />
        public virtual void RemoveProperty(String name) {
            // A missing name or a null group leaves the collection unchanged without an error.
            var dataProperty = PropertyGroupInstance?.PropertyInstances.FirstOrDefault(p => p.Name.Equals(name, StringComparison.OrdinalIgnoreCase));
            if (dataProperty != null) { PropertyGroupInstance.PropertyInstances.Remove(dataProperty); }
        }

        #endregion
        #region Constructors and Destructors

        protected BaseWithProperties() { }
        protected BaseWithProperties(Guid objectId) : base(objectId) { }

        #endregion
    }
}
