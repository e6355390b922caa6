/*
 * One stored value of a PersistedVariable, kept as a row with a nullable column per value type
 * plus a Position. Value reads back the column chosen by the owner's ValueType, so it needs Owner
 * loaded. The typed constructors fill a single column, while AssignValues fills every column the
 * input converts to through the TB.ComponentModel converter. Each new instance gets a fresh
 * ObjectId as its key.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using TB.ComponentModel;

namespace braraVio.Metadata.Entity
{
    public class PersistedVariableValue
    {
        [Key]
        [Column("ObjectId")]
        public Guid ObjectId { get; set; }

        [DatabaseGenerated(DatabaseGeneratedOption.Identity)]
        public virtual int UniqueId { get; protected set; }

        [ForeignKey("OwnerObjectId")]
        public PersistedVariable Owner { get; set; }

        /// <summary>
        /// Set from the owner in the constructors; for instances built from a Guid only this id is
        /// known and Owner stays null.
        /// </summary>
        public Guid OwnerObjectId { get; internal set; }

        public int Position { get; set; }

        [NotMapped]
        public object Value
        {
            get
            { 
                // Throws when only OwnerObjectId is known, as after the Guid constructor.
                if (Owner == null)
                    throw new InvalidOperationException("Owner not set");

                // Float maps to the double column and Integer to the long column; None or any
                // other type yields null rather than throwing.
                switch (Owner.ValueType)
                {
                    case PropertyType.String: return ValueAsString;
                    case PropertyType.Boolean: return ValueAsBool;
                    case PropertyType.DateTime: return ValueAsDateTime;
                    case PropertyType.Decimal: return ValueAsDecimal;
                    case PropertyType.Float: return ValueAsDouble;
                    case PropertyType.Integer: return ValueAsLong;
                    case PropertyType.None:
                    default: return null;
                }
            }
        }

        [Column("BoolValue")]
        public bool? ValueAsBool { get; set; }

        [Column("DateTimeValue")]
        public DateTime? ValueAsDateTime { get; set; }

        [Column("DecimalValue")]
        public decimal? ValueAsDecimal { get; set; }

        [Column("FloatValue")]
        public double? ValueAsDouble { get; set; }

        [Column("LongValue")]
        public long? ValueAsLong { get; set; }

        [Column("StringValue")]
        public string ValueAsString { get; set; }

        public PersistedVariableValue AssignValues(object value)
        {
            // Each convertible column is written and none are cleared first, so a column the new
            // value cannot fill keeps what it held before.
            ValueAsString = value.To<string>();

            if (value.IsConvertibleTo<long>())
                ValueAsLong = value.To<long>();

            // A string becomes a date only when both DateTime.TryParse and the converter accept
            // it.
            if (value is string s && DateTime.TryParse(s, out var d) && s.IsConvertibleTo<DateTime>())
                ValueAsDateTime = s.To<DateTime>();

            if (value.IsConvertibleTo<bool>())
                ValueAsBool = value.To<bool>();

            if (value.IsConvertibleTo<decimal>())
                ValueAsDecimal = value.To<decimal>();

            // A char above short.MaxValue (32767) is converted through ushort to double; other
            // chars take the general double check.
            if (value is char c && c > short.MaxValue)
                ValueAsDouble = c.To<ushort>().To<double>();
            else if (value.IsConvertibleTo<double>())
                ValueAsDouble = value.To<double>();

            // Returns this so the call can be chained after construction.
            return this;
        }

        public override string ToString() =>
            $"PV-Value: {OwnerObjectId}|{Position}";

        /// <summary>
        /// Each typed constructor fills one column and Position, which defaults to 0; the owner
        /// must be non-null because the chained constructor reads its ObjectId.
        /// </summary>
        public PersistedVariableValue(PersistedVariable owner, bool value, int position = 0) : this(owner)
        {
            Position = position;
            ValueAsBool = value;
        }

        public PersistedVariableValue(PersistedVariable owner, DateTime value, int position = 0) : this(owner)
        {
            Position = position;
            ValueAsDateTime = value;
        }
        
        public PersistedVariableValue(PersistedVariable owner, decimal value, int position = 0) : this(owner)
        {
            Position = position;
            ValueAsDecimal = value;
        }
            
        public PersistedVariableValue(PersistedVariable owner, double value, int position = 0) : this(owner)
        {
            Position = position;
            ValueAsDouble = value;
        }
            
        public PersistedVariableValue(PersistedVariable owner, long value, int position = 0) : this(owner)
        {
            Position = position;
            ValueAsLong = value;
        }
            
        public PersistedVariableValue(PersistedVariable owner, string value, int position = 0) : this(owner)
        {
            Position = position;
            ValueAsString = value;
        }

        internal PersistedVariableValue(PersistedVariable owner) : this()
        {
            Owner = owner;
            OwnerObjectId = Owner.ObjectId;
        }

        internal PersistedVariableValue(Guid ownerObjectId) : this()
        {
            OwnerObjectId = ownerObjectId;
        }

        internal PersistedVariableValue()
        {
            // ObjectId is the key and is generated here; UniqueId is assigned by the database.
            ObjectId = Guid.NewGuid();
        }
    }
}
