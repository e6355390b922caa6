/*
 * Describes one reader column: its type, name, ordinal position and value.
 */
using System;

namespace braraVio.Data.Contracts
{
    public interface IDataReaderField
    {
        Type DataType { get; }
        string Name { get; }
        int Ordinal { get; }
        object Value { get; }
    }
}
