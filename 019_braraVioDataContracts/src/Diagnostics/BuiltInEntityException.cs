/*
 * Signals a refused replace or delete of a built-in entity and carries the entity and table names.
 * Both names are written into SerializationInfo and read back under their property names, so the
 * keys in GetObjectData and in the serialization constructor must stay matched.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// Use this exception on operations that requires editing on an entity defined in software
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class BuiltInEntityException : OrgDataException
    {
        public string EntityName { get; set; }
        public string TableName { get; set; }
        
        /// <summary>
        /// Serializes this exception
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue(nameof(EntityName), EntityName);
            info.AddValue(nameof(TableName), TableName);
        }
        /// <summary>
        /// Leaves both names null, so GetObjectData then stores nulls.
        /// </summary>
        public BuiltInEntityException() : base(message: "Cannot replace or delete a BUILT-IN entity!")
        { }

        public BuiltInEntityException(string entityname, string tablename) : base(message: "Cannot replace or delete a BUILT-IN entity!") {
            EntityName = entityname;
            TableName = tablename;
        }
        public BuiltInEntityException(SerializationInfo info, StreamingContext context) : base(info, context) {
            // GetString throws SerializationException when a key is absent, so data written
            // without these keys cannot be read back.
            EntityName = info.GetString(nameof(EntityName));
            TableName = info.GetString(nameof(TableName));
        }
    }
}
