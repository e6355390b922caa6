/*
 * Signals that a BUILT-IN entity was about to be replaced or deleted, and carries the entity and
 * table names. GetObjectData writes those two names and the serialization constructor reads them
 * back under the same keys, so both sides must change together.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace braraVio.Data.Public.Diagnostics
{
    /// <summary>
    /// Occures when an entity to be changed is marked as BUILT-IN.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class BuiltInEntityException : OrgDataException
    {
        public string EntityName { get; set; }
        public string TableName { get; set; }

        /// <summary>
        /// The base call comes first so the standard exception fields are stored alongside the two
        /// names.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue(nameof(EntityName), EntityName);
            info.AddValue(nameof(TableName), TableName);
        }

        public BuiltInEntityException()
            : base("Cannot replace or delete a BUILT-IN entity!")
        {
        }

        public BuiltInEntityException(string entityname, string tablename)
            : base("Cannot replace or delete a BUILT-IN entity!")
        {
            EntityName = entityname;
            TableName = tablename;
        }

        public BuiltInEntityException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            EntityName = info.GetString(nameof(EntityName));
            TableName = info.GetString(nameof(TableName));
        }
    }
}
