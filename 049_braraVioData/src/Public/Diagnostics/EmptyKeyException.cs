using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Public.Diagnostics
{
    /// <summary>
    /// Occures if the key value for an entity is not set, empty or null.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class EmptyKeyException : OrgDataException
    {
        /// <summary>
        /// the type of the entity whose key is null or empty.
        /// </summary>
        public Type Type { get; }

        /// <summary>
        /// Reads type.FullName while building the message, so a null type fails before the
        /// exception exists.
        /// </summary>
        public EmptyKeyException(Type type) :
        base(String.Format(Properties.Resources.Exception_EmptyKeyOnType, type.FullName))
        {
            Type = type;
        }

        /// <summary>
        /// Takes the caller's message as given and does not apply the resource text.
        /// </summary>
        public EmptyKeyException(Type type, string message) : base(message)
        {
            Type = type;
        }
    }
}
