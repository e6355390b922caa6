/*
 * Tests BraraVioCache, which keeps items per registered type. A descriptor's Creator builds
 * missing items, its KeyFormatter turns any key into the stored key, and its Lifetime expires
 * entries. Put registers a type on first use, and Get on an unknown type or key returns null.
 */
using System;
using braraVio.Common.Cache;
using Xunit;

namespace braraVio.Data.Tests
{
    /// <summary>The cache the data entities keep their access vectors in.</summary>
    public class CacheTests
    {
        [Fact]
        public void Get_CreatesMissingItemsOnceAndDropsExpiredOnes()
        {
            var cache = new BraraVioCache();
            var created = 0;
            var descriptor = new CacheDescriptor(typeof(string))
            {
                Creator = key => { created++; return "item " + key; },
                KeyFormatter = key => $"K_{key}"
            };
            Assert.False(cache.IsRegistered(typeof(string)));
            cache.RegisterCache<string>(descriptor);

            Assert.Equal("item 1", cache.Get<string>(1));
            // The int 1 and the string "1" both format to K_1, so the second Get is a hit and
            // Creator runs only once.
            Assert.Equal("item 1", cache.Get<string>("1"));
            Assert.Equal(1, created);

            cache.RemoveByKey<string>(1);
            Assert.Equal(0, cache.GetCount<string>());
            // After removal the same key is created anew, raising the count to 2.
            Assert.Equal("item 1", cache.Get<string>(1));
            Assert.Equal(2, created);

            descriptor.Lifetime = TimeSpan.Zero;
            // With a zero Lifetime the entry put under key 2 is already expired, so Get drops it
            // and Creator supplies "item 2".
            cache.Put("stale", 2);
            Assert.Equal("item 2", cache.Get<string>(2));
            // Registering a type a second time throws.
            Assert.Throws<InvalidOperationException>(() => cache.RegisterCache<string>());
        }

        [Fact]
        public void Put_RegistersTheTypeAndUnknownItemsAreNull()
        {
            var cache = new BraraVioCache();
            Assert.Null(cache.Get<Version>("v"));

            cache.Put(new Version(1, 2), "v");

            Assert.True(cache.IsRegistered(typeof(Version)));
            Assert.Equal(new Version(1, 2), cache.Get<Version>("v"));
            Assert.Null(cache.Get<Version>("w"));
            Assert.Equal(1, cache.GetCount<Version>());
        }
    }
}
