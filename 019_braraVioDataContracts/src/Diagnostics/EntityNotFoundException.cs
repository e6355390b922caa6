/*
 * Reports an entry that could not be located and keeps the key that was looked up as text in Key.
 * With every constructor except the serialization one, Key is set from the key's ToString, or to
 * the resource null constant when the key is null or not given. Key is stored under KeyTag during
 * serialization and read back from the same tag.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// A <see cref="OrgDataException"/> thrown when trying to locate an entry that couldn't be found in the database.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
	public class EntityNotFoundException: OrgDataException
	{
        /// <summary>
        /// Shared by GetObjectData and the serialization constructor, so the stored name cannot
        /// drift between them.
        /// </summary>
        public const string KeyTag = nameof(Key);

        public string Key { get; }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue(name: KeyTag, value: Key);
        }

        public EntityNotFoundException() : base(message: Properties.Resources.Exception_EntityNotFound) {
            Key = Properties.Resources.Constant_Null;
        }

        /// <summary>
        /// A null key interpolates as empty text, so nothing follows the colon in the message while
        /// Key gets the null constant.
        /// </summary>
        public EntityNotFoundException(object key) : base(message: $"{Properties.Resources.Exception_EntityNotFound}: {key}") {
            Key = key?.ToString() ?? Properties.Resources.Constant_Null;
        }

        public EntityNotFoundException(object key, string message) : base(message: message) {
            Key = key?.ToString() ?? Properties.Resources.Constant_Null;
        }

        public EntityNotFoundException(object key, Exception inner) : base(message: $"{Properties.Resources.Exception_EntityNotFound}: {key}", inner: inner) {
            Key = key?.ToString() ?? Properties.Resources.Constant_Null;
        }

        public EntityNotFoundException(object key, string message, Exception inner) : base(message: message, inner: inner) {
            Key = key?.ToString() ?? Properties.Resources.Constant_Null;
        }

        public EntityNotFoundException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
            Key = info.GetString(name: KeyTag);
        }
    }
}
