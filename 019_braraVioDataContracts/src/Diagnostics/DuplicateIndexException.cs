using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// Use this exception to indicate that an creation of a new index was not successful because of duplicate indices found.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class DuplicateIndexException : OrgDataException
    {
        public string IndexName { get; set; }
        public string TableName { get; set; }

        /// <summary>
        /// Serializes this exception
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The base data is written first, then the names, under keys matching the property
            // names.
            base.GetObjectData(info, context);
            info.AddValue(nameof(IndexName), IndexName);
            info.AddValue(nameof(TableName), TableName);
        }

        public DuplicateIndexException(string message, string table, string index) : base(message) {
            IndexName = index;
            TableName = table;
        }

        /// <summary>
        /// Unlike the overload without an inner exception, this one wraps the message with the
        /// table and index names.
        /// </summary>
        public DuplicateIndexException(string message, string table, string index, Exception inner) : base(message: $"FAILED on table {table} index {index} original message: {message}", inner: inner) {
            IndexName = index;
            TableName = table;
        }

        /// <summary>
        /// Reads the keys written by GetObjectData, so the property names act as serialized field
        /// names.
        /// </summary>
        public DuplicateIndexException(SerializationInfo info, StreamingContext context) : base(info, context) {
            IndexName = info.GetString(nameof(IndexName));
            TableName = info.GetString(nameof(TableName));
        }
    }
}
