using System;

namespace braraVio.Common.Cache.Diagnostics
{
    /// <summary>
    /// Thrown when attempting to register a type that has already been registered in the cache.
    /// </summary>
    public class BraraVioCacheDuplicateTypeException : BraraVioCacheException
    {
        public Type Type
        {
            get;
            private set;
        }

        /// <summary>
        /// A null type is accepted here, unlike the other cache exceptions, because of the
        /// null-conditional FullName. Type then stays null.
        /// </summary>
        public BraraVioCacheDuplicateTypeException(Type type)
            : base(string.Format("braraVio cache: type {0} has already been registered with the cache", type?.FullName))
        {
            Type = type;
        }
    }
}
