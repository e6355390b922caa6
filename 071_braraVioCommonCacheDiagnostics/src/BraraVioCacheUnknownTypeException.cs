using System;

namespace braraVio.Common.Cache.Diagnostics
{
    /// <summary>
    /// Thrown on an attempt to access a Provider/Cache from the Cache Manager for a type that has not been registered in the cache.
    /// </summary>
    public class BraraVioCacheUnknownTypeException : BraraVioCacheException
    {
        public Type UnknownType
        {
            get;
            private set;
        }

        /// <summary>
        /// unknownType must not be null: its FullName is read while the message is built, so null
        /// throws before this exception is created.
        /// </summary>
        public BraraVioCacheUnknownTypeException(Type unknownType)
            : base(string.Format("braraVio cache: type '{0}' has not been registered with the cache!", unknownType.FullName))
        {
            UnknownType = unknownType;
        }
    }
}
