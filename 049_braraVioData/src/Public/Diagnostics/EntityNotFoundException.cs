/*
 * Reports a missing entity and keeps its key as a string for callers and for serialization. Every
 * key-taking constructor turns a null key into the text "null", so Key is non-null after those
 * constructors run. The serialization constructor restores Key from the entry that GetObjectData
 * writes.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace braraVio.Data.Public.Diagnostics
{
    [Serializable]
    [ComVisible(true)]
    public class EntityNotFoundException : OrgDataException
    {
        /// <summary>
        /// the key of the entity that could not be found.
        /// </summary>
        public string Key { get; }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue(nameof(Key), Key);
        }

        /// <summary>
        /// The message formats the raw key. A Guid key gives "Entity not found: " followed by the
        /// Guid text, and a null key leaves the message ending after the colon.
        /// </summary>
        public EntityNotFoundException(object key) :
            base(string.Format("Entity not found: {0}", key))
        {
            Key = key?.ToString() ?? "null";
        }

        public EntityNotFoundException(object key, string message) : base(message)
        {
            Key = key?.ToString() ?? "null";
        }

        public EntityNotFoundException(object key, Exception inner) :
            base(string.Format("Entity not found: {0}", key), inner)
        {
            Key = key?.ToString() ?? "null";
        }

        public EntityNotFoundException(object key, string message, Exception inner) : base(message, inner)
        {
            Key = key?.ToString() ?? "null";
        }

        public EntityNotFoundException(SerializationInfo info,
            StreamingContext context) : base(info, context)
        {
            Key = info.GetString(nameof(Key));
        }
    }
}
