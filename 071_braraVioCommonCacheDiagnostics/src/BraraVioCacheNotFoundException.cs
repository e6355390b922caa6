using System;

namespace braraVio.Common.Cache.Diagnostics
{
    /// <summary>
    /// Thrown when an item is not available in the registered cache.
    /// </summary>
    public class BraraVioCacheNotFoundException : BraraVioCacheException
    {
        public object Key
        {
            get;
            private set;
        }

        public Type Type
        {
            get;
            private set;
        }

        /// <summary>
        /// type must not be null, since FullName is read in the base call. Key is formatted with
        /// its ToString, so a null key is still accepted.
        /// </summary>
        public BraraVioCacheNotFoundException(Type type, object key)
            : base(string.Format("braraVio cache: item of type '{0}' not found with key '{1}'!", type.FullName, key))
        {
            Key = key;
            Type = type;
        }
    }
}
