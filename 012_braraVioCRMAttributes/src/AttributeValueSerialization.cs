/*
 * Holds an attribute value's kind, text and memo as plain settable properties, with no checks on
 * any of them.
 */
using System;
using braraVio.CRM.Attributes.DataModel;

namespace braraVio.CRM.Attributes
{
    public class AttributeValueSerialization
    {

        /// <summary>
        /// Leaves ValueType at Regular, the enum's zero default, and both strings null.
        /// </summary>
        public AttributeValueSerialization() { }
        public AttributeValueSerialization(AttributeValue.ValueTypeEnum valueType, string value, string memo)
        {
            ValueType = valueType;
            Value = value;
            Memo = memo;
        }

        public AttributeValue.ValueTypeEnum ValueType { get; set; }
        public string Value { get; set; }
        public string Memo { get; set; }

    }
}
