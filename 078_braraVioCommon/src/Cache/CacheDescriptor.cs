using System;

namespace braraVio.Common.Cache
{
    /// <summary>
    /// The descriptor of one cached type; resolved with a <see cref="Type"/> parameter.
    /// </summary>
    public class CacheDescriptor : ICacheDescriptor
    {
        /// <summary>The lifetime of an item when none is set.</summary>
        public static readonly TimeSpan DefaultLifetime = TimeSpan.FromMinutes(5);

        public CacheDescriptor(Type type)
        {
            Type = type ?? throw new ArgumentNullException(nameof(type));
        }

        public Type Type { get; }

        public Func<object, object> Creator { get; set; }

        public Func<object, string> KeyFormatter { get; set; } = key => Convert.ToString(key);

        public TimeSpan Lifetime { get; set; } = DefaultLifetime;
    }
}
