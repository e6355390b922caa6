/*
 * Stores one value of a PersistedVariable at a Position in several typed columns at once.
 * AssignValues fills the string column and every other column the value converts to. Value reads
 * back only the column chosen by the owner's ValueType, so the same row can answer as a string,
 * number, date or flag.
 */
using System;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Shared;
using Newtonsoft.Json;
using TB.ComponentModel;

namespace braraVio.Metadata.Shared
{
    /// <summary>
    /// One value of a <see cref="PersistedVariable"/> at its position, kept in the column of each type it converts to.
    /// </summary>
    public class PersistedVariableValue : DataEntityBase
    {
        private PersistedVariable _owner;
        private Guid _ownerObjectId;
        private int _position;
        private bool? _valueAsBool;
        private DateTime? _valueAsDateTime;
        private decimal? _valueAsDecimal;
        private double? _valueAsDouble;
        private long? _valueAsLong;
        private string _valueAsString;

        /// <summary>
        /// Every row gets a fresh ObjectId, including rows made through the owner constructor.
        /// </summary>
        public PersistedVariableValue() => ObjectId = Guid.NewGuid();

        /// <summary>
        /// Position defaults to 0 for a single value; the owner's Value setter passes each
        /// element's index.
        /// </summary>
        public PersistedVariableValue(PersistedVariable owner, int position = 0) : this()
        {
            Owner = owner;
            Position = position;
        }

        [JsonIgnore]
        public PersistedVariable Owner
        {
            get => _owner;
            set
            {
                _owner = value;
                // A null owner leaves OwnerObjectId as it was, so the stored link survives
                // detaching.
                if (value != null) OwnerObjectId = value.ObjectId;
            }
        }

        public Guid OwnerObjectId
        {
            get => _ownerObjectId;
            set => SetPropertyValue(ref _ownerObjectId, value);
        }

        public int Position
        {
            get => _position;
            set => SetPropertyValue(ref _position, value);
        }

        /// <summary>
        /// The value in the column of the owner's value type; null without an owner or for other types.
        /// </summary>
        [JsonIgnore]
        public object Value
        {
            get
            {
                // Float reads the double column and Integer the long column; the column is chosen
                // on each read, so changing the owner's ValueType changes what Value returns.
                switch (Owner?.ValueType)
                {
                    case PropertyType.String: return ValueAsString;
                    case PropertyType.Boolean: return ValueAsBool;
                    case PropertyType.DateTime: return ValueAsDateTime;
                    case PropertyType.Decimal: return ValueAsDecimal;
                    case PropertyType.Float: return ValueAsDouble;
                    case PropertyType.Integer: return ValueAsLong;
                    default: return null;
                }
            }
        }

        public bool? ValueAsBool
        {
            get => _valueAsBool;
            set => SetPropertyValue(ref _valueAsBool, value);
        }

        public DateTime? ValueAsDateTime
        {
            get => _valueAsDateTime;
            set => SetPropertyValue(ref _valueAsDateTime, value);
        }

        public decimal? ValueAsDecimal
        {
            get => _valueAsDecimal;
            set => SetPropertyValue(ref _valueAsDecimal, value);
        }

        public double? ValueAsDouble
        {
            get => _valueAsDouble;
            set => SetPropertyValue(ref _valueAsDouble, value);
        }

        public long? ValueAsLong
        {
            get => _valueAsLong;
            set => SetPropertyValue(ref _valueAsLong, value);
        }

        public string ValueAsString
        {
            get => _valueAsString;
            set => SetPropertyValue(ref _valueAsString, value);
        }

        /// <summary>
        /// Keeps the value in every column whose type it converts to.
        /// </summary>
        public PersistedVariableValue AssignValues(object value)
        {
            // Expects a non-null value: the owner's Value setter returns on null before calling
            // this. Columns the value does not convert to keep their earlier content.
            ValueAsString = value.ConvertTo<string>();
            // A string such as "42" that converts fills the long, decimal and double columns as
            // well as the string one.
            if (value.CanConvertTo<long>()) ValueAsLong = value.ConvertTo<long>();
            // Dates come only from a DateTime or from a string that converts to one, so a number
            // never fills the date column.
            if (value is DateTime || value is string && value.CanConvertTo<DateTime>()) ValueAsDateTime = value.ConvertTo<DateTime>();
            if (value.CanConvertTo<bool>()) ValueAsBool = value.ConvertTo<bool>();
            if (value.CanConvertTo<decimal>()) ValueAsDecimal = value.ConvertTo<decimal>();
            if (value.CanConvertTo<double>()) ValueAsDouble = value.ConvertTo<double>();
            return this;
        }

        public override string ToString() => $"PV-Value: {OwnerObjectId}|{Position}";
    }
}
