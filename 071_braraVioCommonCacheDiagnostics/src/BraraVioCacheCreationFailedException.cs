using System;

namespace braraVio.Common.Cache.Diagnostics
{
    /// <summary>
    /// Thrown on failure to create an instance of a type for the cache.
    /// </summary>
    public class BraraVioCacheCreationFailedException : BraraVioCacheException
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
        /// type must not be null, because FullName is read while building the message and would
        /// throw before the base constructor runs. A null key is allowed.
        /// </summary>
        public BraraVioCacheCreationFailedException(Type type, object key)
            : base(string.Format("braraVio cache: FAILED creating an item of type '{0}' with key '{1}'!", type.FullName, key))
        {
            Key = key;
            Type = type;
        }
    }
}
