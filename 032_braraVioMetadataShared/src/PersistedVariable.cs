/*
 * Holds a variable's values as PersistedVariableValue rows, one per position, and derives its
 * other views from them. Setting Value clears the rows and the cached text, infers IsArray,
 * SystemType and ValueType from the assigned object, then adds one row per element. Reading Value,
 * ValueAsArray or ValueAsText orders the rows by Position, and each row answers through the column
 * picked by this variable's ValueType.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Newtonsoft.Json;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using TB.ComponentModel;

namespace braraVio.Metadata.Shared
{
    /// <summary>
    /// A persisted variable as the metadata facade reads it (for example the lookup values of a field):
    /// its values are the ordered <see cref="ValueEntries"/>.
    /// </summary>
    public class PersistedVariable : BaseWithProperties, IPersistedVariable
    {
        /// <summary>
        /// Joins the row strings in ValueAsText; a semicolon unless changed.
        /// </summary>
        private string _arraySeparator = ";";
        private string _comment;
        private string _expression;
        private bool _isArray;
        private PersistVarOptions _options;
        private Type _systemType;
        private ITableDescriptor _table;
        private Guid? _tableDescriptorObjectId;
        private ICollection<PersistedVariableValue> _valueEntries;
        private string _valueAsText;
        private PropertyType _valueType;

        public PersistedVariable() : this(Guid.NewGuid()) { }

        public PersistedVariable(Guid objectId) : base(objectId) { }

        public override string GroupName => "PersistedVariable." + ObjectId.ToStringWithoutBraces();

        public string ArraySeparator
        {
            get => _arraySeparator;
            set => SetPropertyValue(ref _arraySeparator, value);
        }

        public string Comment
        {
            get => _comment;
            set => SetPropertyValue(ref _comment, value);
        }

        /// <summary>
        /// Reading the count creates the empty collection, so HasValueEntries is true afterwards.
        /// </summary>
        [JsonIgnore]
        public int CountValues => ValueEntries.Count;

        public string Expression
        {
            get => _expression;
            set => SetPropertyValue(ref _expression, value);
        }

        [JsonIgnore]
        public bool HasValueEntries => _valueEntries != null;

        public bool IsArray
        {
            get => _isArray;
            set => SetPropertyValue(ref _isArray, value);
        }

        public PersistVarOptions Options
        {
            get => _options;
            set => SetPropertyValue(ref _options, value);
        }

        IDataProperties IPersistedVariable.Properties => Properties;

        [JsonIgnore]
        public Type SystemType
        {
            // An explicitly set type wins; otherwise the ValueType map decides, and a ValueType
            // missing from the map falls back to string.
            get => _systemType ?? (DataProperty.PropertyTypeToSystemTypeMap.TryGetValue(ValueType, out var type) ? type : typeof(string));
            set => SetPropertyValue(ref _systemType, value);
        }

        [JsonIgnore]
        public ITableDescriptor Table
        {
            get => _table;
            set
            {
                SetPropertyValue(ref _table, value);
                // Keeps the stored id in step with the descriptor; assigning null clears the id as
                // well.
                TableDescriptorObjectId = value?.ObjectId;
            }
        }

        public Guid? TableDescriptorObjectId
        {
            get => _tableDescriptorObjectId;
            set => SetPropertyValue(ref _tableDescriptorObjectId, value);
        }

        /// <summary>
        /// The one value, or the array of values of an array variable.
        /// </summary>
        [JsonIgnore]
        public object Value
        {
            // An array variable returns the typed array; otherwise the row with the lowest
            // Position gives the value, or null when there are no rows.
            get => IsArray ? ValueAsArray : ValueEntries.OrderBy(p => p.Position).FirstOrDefault()?.Value;
            set
            {
                ValueEntries.Clear();
                // Dropping the cached text makes ValueAsText derive from the new rows again.
                _valueAsText = null;
                if (value == null)
                {
                    OnPropertyChanged();
                    return;
                }

                // A string is IEnumerable but is kept as one value; any other enumerable is split
                // into its elements.
                var values = value is string || !(value is IEnumerable enumerable) ? new[] { value } : enumerable.Cast<object>().ToArray();
                // Example: "abc" gives one row and IsArray false, new[] { 5 } gives one row but
                // IsArray true.
                IsArray = values.Length != 1 || value is Array;
                SystemType = value is Array array ? array.GetType().GetElementType() : value.GetType();
                // ValueType changes only when the inferred type is a value of the map; otherwise
                // the previous ValueType stays.
                var valueType = DataProperty.PropertyTypeToSystemTypeMap.FirstOrDefault(p => p.Value == SystemType);
                if (valueType.Value != null) ValueType = valueType.Key;
                // Each element is stored in every column it converts to, with its zero-based index
                // as Position.
                for (var position = 0; position < values.Length; position++)
                    ValueEntries.Add(new PersistedVariableValue(this, position).AssignValues(values[position]));
                OnPropertyChanged();
            }
        }

        [JsonIgnore]
        public Array ValueAsArray
        {
            get
            {
                // A non-array variable is wrapped as a one-element object array.
                if (!IsArray) return new[] { Value };
                var entries = ValueEntries.OrderBy(p => p.Position).ToList();
                // Each row value is converted to SystemType, so an int array comes back as
                // Int32[].
                var values = Array.CreateInstance(SystemType, entries.Count);
                for (var ix = 0; ix < entries.Count; ix++)
                    values.SetValue(UniversalTypeConverter.Convert(entries[ix].Value, SystemType), ix);
                return values;
            }
        }

        public string ValueAsText
        {
            // Text set explicitly is returned as is; otherwise the row strings are joined by
            // position, e.g. rows "a" and "b" with ";" give "a;b".
            get => _valueAsText ?? string.Join(ArraySeparator, ValueEntries.OrderBy(p => p.Position).Select(p => p.ValueAsString));
            set => SetPropertyValue(ref _valueAsText, value);
        }

        public ICollection<PersistedVariableValue> ValueEntries
        {
            // Created on first read, and again after null is assigned, so the getter never returns
            // null.
            get => _valueEntries ?? (_valueEntries = new ObservableCollection<PersistedVariableValue>());
            set => _valueEntries = value;
        }

        public PropertyType ValueType
        {
            get => _valueType;
            set => SetPropertyValue(ref _valueType, value);
        }

        protected override IPropertyGroup LoadPropertyGroup() => new PropertyGroup(ObjectId, GroupName);

        public override string ToString() => $"{Name} [{ObjectId.ToStringWithoutBraces()}]";
    }
}
