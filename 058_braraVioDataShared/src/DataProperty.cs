/*
 * Defines a named, typed value linked to an object through ReferenceObjectId and stored as a
 * string plus the full name of its CLR type. Setting Value turns the object into a string with the
 * To extension, records its runtime type and derives PropertyType from it. Reading Value converts
 * the string back to that recorded type. The two static maps translate between PropertyType and
 * CLR types. Changes are reported through the base setters, and ValueAsString reports under the
 * name "Value".
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using TB.ComponentModel;

namespace braraVio.Data.Shared
{
    public class DataProperty : BaseWithModificationInfo, IDataProperty
    {
        /// <summary>
        /// Maps each PropertyType to one CLR type; Integer maps to long, and both text kinds map to
        /// string.
        /// </summary>
        public static readonly IDictionary<PropertyType, Type> PropertyTypeToSystemTypeMap =
            new Dictionary<PropertyType, Type>
                {
                    { PropertyType.Boolean, typeof(bool)},
                    { PropertyType.DateTime, typeof(DateTime)},
                    { PropertyType.Decimal, typeof(decimal)},
                    { PropertyType.Double, typeof(double)},
                    { PropertyType.Integer, typeof(long)},
                    { PropertyType.MultiText, typeof(string)},
                    { PropertyType.Text, typeof(string)}
                };

        /// <summary>
        /// This map is many-to-one, so a round trip can change the type: decimal maps to Double,
        /// which maps back to double, and Guid, char and object all become Text.
        /// </summary>
        public static readonly IDictionary<Type, PropertyType> SystemTypeToPropertyTypeMap =
            new Dictionary<Type, PropertyType>
                {
                    { typeof(bool), PropertyType.Boolean },
                    { typeof(char), PropertyType.Text },
                    { typeof(string), PropertyType.Text },
                    { typeof(object), PropertyType.Text },
                    { typeof(byte), PropertyType.Integer },
                    { typeof(short), PropertyType.Integer },
                    { typeof(int), PropertyType.Integer },
                    { typeof(long), PropertyType.Integer },
                    { typeof(ushort), PropertyType.Integer },
                    { typeof(uint), PropertyType.Integer },
                    { typeof(ulong), PropertyType.Double },
                    { typeof(float), PropertyType.Double },
                    { typeof(double), PropertyType.Double },
                    { typeof(decimal), PropertyType.Double },
                    { typeof(DateTime), PropertyType.DateTime },
                    { typeof(TimeSpan), PropertyType.DateTime },
                    { typeof(Guid), PropertyType.Text }
                };

        private string _comment;
        private bool _isBuiltIn;
        private bool _isHidden;
        private PropertyType _propertyType;
        private Guid _referenceObjectId;

        private string _valueAsString;

        private string _systemTypeStringValue;

        #region IDataProperty Members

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

        public bool IsHidden
        {
            get { return _isHidden; }
            set { SetPropertyValue(ref _isHidden, value); }
        }

        public PropertyType PropertyType
        {
            get { return _propertyType; }
            set { SetPropertyValue(ref _propertyType, value); }
        }

        public Guid ReferenceObjectId
        {
            get { return _referenceObjectId; }
            set { SetPropertyValue(ref _referenceObjectId, value); }
        }

        /// <summary>
        /// This is a plain auto-property, so setting it raises no notification and does not mark
        /// the property modified.
        /// </summary>
        public object ReferencingEntity { get; set; }

        public Type SystemType
        {
            // A null or empty stored name reads as typeof(object). Otherwise Type.GetType resolves
            // the full name, which without an assembly name finds only types in the calling
            // assembly or the core library.
            get { return string.IsNullOrEmpty(_systemTypeStringValue) ? typeof(object) : Type.GetType(_systemTypeStringValue); }
            // The setter writes the field directly, so it raises no event and sets no modified
            // flag; null is stored as null and reads back as object.
            set { _systemTypeStringValue = (value != null) ? value.FullName : null; }
        }

        [JsonIgnore]
        public string SystemTypeStringValue
        {
            get { return _systemTypeStringValue; }
            set { SetPropertyValue(ref _systemTypeStringValue, value); }
        }

        public object Value
        {
            get { return ConvertFromStringValue(_valueAsString); }
            set
            {
                // Null clears the string but leaves SystemType and PropertyType unchanged.
                if (value == null)
                {
                    ValueAsString = null;
                    return;
                }

                // The order is string first, then type, then kind: setting the int 42 stores "42"
                // and System.Int32, and the kind comes from the converter for Int32.
                ValueAsString = value.To<string>();
                SystemType = value.GetType();
                PropertyType = PropertyTypeToSystemTypeConverter.ConvertToPropertyType(SystemType);
            }
        }

        public string ValueAsString
        {
            get { return _valueAsString; }
            // The change is reported under "Value", so listeners bound to Value see it.
            set { SetPropertyValue(ref _valueAsString, value, "Value"); }
        }

        #endregion

        /// <summary>
        /// Hides the base Clone and builds a new property through the value constructor, so
        /// ObjectId, UniqueId and event subscribers are not copied here. The SystemType set
        /// afterwards overrides the type derived from Value.
        /// </summary>
        public new object Clone()
        {
            return new DataProperty(ReferenceObjectId, Name, Value)
                       {
                           Comment = Comment,
                           IsBuiltIn = IsBuiltIn,
                           IsHidden = IsHidden,
                           PropertyType = PropertyType,
                           SystemType = SystemType
                       };
        }

        public override string ToString()
        {
            // Shows at most 15 characters of the value, so "Hello, wide world" appears as "Hello,
            // wide wor".
            return "DataProperty: " + Name + "|" + (ValueAsString != null ? ValueAsString.Substring(0, Math.Min(ValueAsString.Length, 15)) : "null");
        }


        #region Ctors

        public DataProperty()
        {

        }

        public DataProperty(Guid referenceObjectId)
        {
          
            _referenceObjectId = referenceObjectId;
        }

        public DataProperty(Guid referenceObjectId, string name, object value)
        {
            _referenceObjectId = referenceObjectId;
            // The name is written to the field directly, so it raises no notification.
            _name = name;
            Value = value;
            // Clears the modified flag that setting Value may have raised; the flag only changes
            // if the entry is tracked.
            IsModified = false;
        }

        #endregion

        #region Private Methods

        private object ConvertFromStringValue(string valueAsString)
        {
            // An empty string reads back as null, the same as an unset value.
            if (string.IsNullOrEmpty(valueAsString))
            {
                return null;
            }
            return valueAsString.To(SystemType);
        }

        #endregion
    }
}
