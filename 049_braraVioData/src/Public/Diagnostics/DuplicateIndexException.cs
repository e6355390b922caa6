/*
 * Reports that a table index would receive a duplicate entry, and keeps the table and index names.
 * GetObjectData and the serialization constructor store and restore both names under their
 * property names, so the two must stay in step.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace braraVio.Data.Public.Diagnostics
{
    /// <summary>
    /// Occures when an index of a table would receive a duplicate entry.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class DuplicateIndexException : OrgDataException
    {
        public string IndexName { get; set; }
        public string TableName { get; set; }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue(nameof(IndexName), IndexName);
            info.AddValue(nameof(TableName), TableName);
        }

        /// <summary>
        /// The message passes through unchanged; note that the arguments come in the order table,
        /// then index.
        /// </summary>
        public DuplicateIndexException(string message, string table, string index) : base(message)
        {
            IndexName = index;
            TableName = table;
        }

        // An exception that wraps the original exception
        public DuplicateIndexException(string message, string table, string index, Exception inner) : base("FAILED on table " + table + " index " + index + " original message: " + message, inner)
        {
            // The message is rebuilt here: table "Users", index "IX_Name" and message "dup" give
            // "FAILED on table Users index IX_Name original message: dup".
            IndexName = index;
            TableName = table;
        }

        public DuplicateIndexException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            IndexName = info.GetString(nameof(IndexName));
            TableName = info.GetString(nameof(TableName));
        }
    }
}
