/*
 * Holds one column of a data reader row: its name, position, CLR type and value, all of which can
 * be set after construction.
 */
using System;
using braraVio.Data.Contracts;

namespace braraVio.Data.Shared
{
    public class DataReaderField : IDataReaderField
    {
        #region IDataReaderField Members

        public Type DataType { get; set; }
        public string Name { get; set; }
        public int Ordinal { get; set; }
        public object Value { get; set; }

        #endregion

        public override string ToString()
        {
            // The formatted text shows only the first 20 characters of the value, so a
            // 30-character string is cut to 20.
            string valueText = Value.ToString();
            return string.Format("DataReaderField: {0}|{1}|{2}|{3}",
                                 Ordinal, Name, DataType.Name, valueText.Substring(0, Math.Min(valueText.Length, 20)));
        }

        #region Ctors

        public DataReaderField(string name, int ordinal, Type type, object value)
        {
            DataType = type;
            Name = name;
            Ordinal = ordinal;
            Value = value;
        }

        #endregion
    }
}
