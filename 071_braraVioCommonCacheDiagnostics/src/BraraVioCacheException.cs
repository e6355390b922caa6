using System;

namespace braraVio.Common.Cache.Diagnostics
{
    /// <summary>
    /// Base of the braraVio cache errors; also thrown as such when a cache or an item is missing.
    /// </summary>
    [Serializable]
    public class BraraVioCacheException : Exception
    {
        public BraraVioCacheException(string message)
            : base(message)
        {
        }

        public BraraVioCacheException(string message, Exception inner)
            : base(message, inner)
        {
        }
    }
}
