/*
 * Bundles a name, ordinal position, type and value; the constructor sets all four, and each
 * property stays publicly settable afterwards.
 */
using System;

namespace braraVio.Data.SqlProvider
{
    public class DataReaderRow
    {
        public Type DataType { get; set; }
        public string Name { get; set; }
        public int Ordinal { get; set; }
        public object Value { get; set; }

        /// <summary>
        /// Arguments come as name, ordinal, type, value, and nothing checks that value matches
        /// type.
        /// </summary>
        public DataReaderRow(string name, int ordinal, Type type, object value)
        {
            DataType = type;
            Name = name;
            Ordinal = ordinal;
            Value = value;
        }
    }
}
