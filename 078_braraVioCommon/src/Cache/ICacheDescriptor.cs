using System;

namespace braraVio.Common.Cache
{
    /// <summary>
    /// Describes how the items of one type are kept in an <see cref="IBraraVioCache"/>.
    /// </summary>
    public interface ICacheDescriptor
    {
        /// <summary>The type of the items.</summary>
        Type Type { get; }

        /// <summary>Creates the item for a key that the cache doesn't hold; null leaves it missing.</summary>
        Func<object, object> Creator { get; set; }

        /// <summary>Turns a key into the key the item is stored under.</summary>
        Func<object, string> KeyFormatter { get; set; }

        /// <summary>How long an item stays valid after it was put.</summary>
        TimeSpan Lifetime { get; set; }
    }
}
