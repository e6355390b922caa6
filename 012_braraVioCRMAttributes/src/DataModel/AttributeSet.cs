using braraVio.CRM.Attributes.Resources.Localization;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace braraVio.CRM.Attributes.DataModel
{
	/// <summary>
	/// Represents an object that stores attribute set information.
	/// </summary>
	public class AttributeSet : INotifyPropertyChanged
    {

        /// <summary>
        /// Backing fields exist so the date setters can raise PropertyChanged only on real change.
        /// </summary>
        private ObservableCollection<AttributeValue> _attributeValues;
        private DateTime? _validFrom;
        private DateTime? _validTo;

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeSet"/> class.
        /// </summary>
        /// <param name="name">Attribute set name.</param>
        /// <param name="id">Attribute set database ID.</param>
        /// <param name="oid">Unique attribute set OID.</param>
        /// <param name="attributeValues">The attribute values.</param>
        /// <param name="validFrom">The valid from date.</param>
        /// <param name="validTo">The valid to date.</param>
        public AttributeSet(string name, string id, string oid, IList<AttributeValue> attributeValues, DateTime? validFrom, DateTime? validTo)
        {
            Name = name;
            Id = id;
            Oid = oid;
            // Copies the caller's list into a new collection. Later changes to the passed list do
            // not show here, and a null list throws.
            AttributeValues = new ObservableCollection<AttributeValue>(attributeValues);
            ValidFrom = validFrom;
            ValidTo = validTo;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeSet"/> class.
        /// </summary>
        /// <param name="name">Attribute set name.</param>
        /// <param name="id">Attribute set database ID.</param>
        /// <param name="oid">Unique attribute set OID.</param>
        /// <param name="attributeValues">The attribute values.</param>
        /// <param name="validFrom">The valid from date.</param>
        /// <param name="validTo">The valid to date.</param>
        /// <param name="attributeValuesExtended">The attribute values extended.</param>
        public AttributeSet(string name, string id, string oid, IList<AttributeValue> attributeValues, DateTime? validFrom, DateTime? validTo, IList<AttributeValue> attributeValuesExtended)
            : this(name, id, oid, attributeValues, validFrom, validTo)
        {
            // Runs after the chained constructor has set the regular values and dates. A null list
            // throws here too.
            AttributeValuesExtended = new ObservableCollection<AttributeValue>(attributeValuesExtended);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="AttributeSet"/> class.
        /// Only for Addin purposes, If we need just AttributeSet but
        /// attributes are not required to be loaded immediately.
        /// </summary>
        /// <param name="name">Attribute set name.</param>
        /// <param name="id">Attribute set database ID.</param>
        public AttributeSet(string name, string id)
        {
            // Dates and Oid stay null and AttributeValuesExtended is not created, so readers of
            // that property must expect null for sets built this way.
            Name = name;
            Id = id;
            AttributeValues = new ObservableCollection<AttributeValue>();
        }

        /// <summary>
        /// Gets or sets attribute set name.
        /// </summary>
        /// <value>Attribute set name.</value>
        public string Name { get; private set; }

        /// <summary>
        /// Gets or sets the database ID.
        /// </summary>
        /// <value>Database ID.</value>
        public string Id { get; private set; }

        /// <summary>
        /// Gets or sets the unique OID.
        /// </summary>
        /// <value>Unique OID.</value>
        public string Oid { get; private set; }

        /// <summary>
        /// Gets or sets attribute values.
        /// </summary>
        /// <value>Attribute values.</value>
        public ObservableCollection<AttributeValue> AttributeValues
        {
            get => _attributeValues;
            set
            {
                // Replacing the collection raises no PropertyChanged. Bindings see the new
                // collection only if they re-read it.
                if (_attributeValues != value)
                {
                    _attributeValues = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the extended attribute values.
        /// </summary>
        /// <value>The extended attribute values.</value>
        public ObservableCollection<AttributeValue> AttributeValuesExtended { get; private set; }

        /// <summary>
        /// Gets or sets the valid from date.
        /// </summary>
        /// <value>The valid from date.</value>
        public DateTime? ValidFrom
        {
            get => _validFrom;
            set
            {
                // Comparing nullable dates treats null and a value as different. Setting the same
                // date twice raises the event only once.
                if (_validFrom != value)
                {
                    _validFrom = value;
                    OnPropertyChanged("ValidFrom");
                }
            }
        }

        /// <summary>
        /// Gets or sets the valid to date.
        /// </summary>
        /// <value>The valid to date.</value>
        public DateTime? ValidTo
        {
            get => _validTo;
            set
            {
                if (_validTo != value)
                {
                    _validTo = value;
                    OnPropertyChanged("ValidTo");
                }
            }
        }

		/// <summary>
		/// Returns a <see cref="System.String" /> that represents this instance.
		/// </summary>
		/// <returns>
		/// A <see cref="System.String" /> that represents this instance.
		/// </returns>
		public override string ToString()
		{
            // The two bracketed names are placeholder sets. They are shown with the localized text
            // from the resources, and every other name is shown as stored.
            if (Name == "<AllAttributes>")
            {
                return Strings.SetName_AllAttributes;
            }
            else if (Name == "<NewSet>")
            {
                return Strings.SetName_NewSet;
            }
            else
			{
                return Name;
            }
		}

        /// <summary>
        /// Copy the handler to a local before testing it if handlers may be removed from another
        /// thread. As written, it is read twice.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
