using System;
using System.Runtime.InteropServices;

namespace braraVio.Data.Contracts.Diagnostics
{
    /// <summary>
    /// A <see cref="OrgDataException"/> thrown when a <see cref="IDataEntity"/> type doesn't have a unique key defined.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    public class EmptyKeyException : OrgDataException
    {
        public Type Type { get; }
        /// <summary>
        /// Reads type.FullName while building the message, so a null type throws before this
        /// exception exists.
        /// </summary>
        public EmptyKeyException(Type type) : base(string.Format(format: Properties.Resources.Exception_EmptyKeyOnType, arg0: type.FullName))
        {
            Type = type;
        }

        /// <summary>
        /// Uses the caller's message as given; the type is only stored.
        /// </summary>
        public EmptyKeyException(Type type, string message) : base(message)
        {
            Type = type;
        }
    }
}
