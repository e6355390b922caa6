/*
 * Regions live in a concurrent dictionary keyed by the exact type argument. Each region turns keys
 * into strings with its descriptor's formatter, and each stored entry carries an absolute UTC
 * expiry. An entry's age is checked only when it is read: Get drops an expired entry, while
 * GetCount just skips expired ones. RegisterCache must come before any Put of the same type,
 * because Put registers a default region.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;

namespace braraVio.Common.Cache
{
    /// <summary>
    /// Keeps items per registered type in memory. A type is registered with a descriptor, or on its first Put;
    /// a missing or expired item of a type whose descriptor has a creator is created on Get.
    /// </summary>
    public class BraraVioCache : IBraraVioCache
    {
        /// <summary>
        /// A base type or interface used as T gets a region separate from its implementations.
        /// </summary>
        private readonly ConcurrentDictionary<Type, Region> _regions = new ConcurrentDictionary<Type, Region>();

        /// <summary>
        /// A null type gives false instead of the dictionary's exception.
        /// </summary>
        public bool IsRegistered(Type type) => type != null && _regions.ContainsKey(type);

        public void RegisterCache<T>() => RegisterCache<T>(new CacheDescriptor(typeof(T)));

        public void RegisterCache<T>(ICacheDescriptor descriptor)
        {
            if (descriptor == null) throw new ArgumentNullException(nameof(descriptor));
            // TryAdd also fails for a type that an earlier Put registered, so this throws then.
            if (!_regions.TryAdd(typeof(T), new Region(descriptor)))
                throw new InvalidOperationException($"braraVio cache: type {typeof(T).FullName} has already been registered with the cache");
        }

        public T Get<T>(object key)
        {
            // Reading an unregistered type creates no region; only Put does that.
            if (!_regions.TryGetValue(typeof(T), out var region)) return default(T);
            var storedKey = region.FormatKey(key);
            // An entry counts only while Expires is strictly later than now: one put at 10:00 with
            // 5 minutes misses at exactly 10:05.
            if (region.Items.TryGetValue(storedKey, out var entry) && entry.Expires > DateTime.UtcNow)
                return (T)entry.Value;
            // Drops a stale entry even when no creator follows, so it cannot be read later.
            region.Items.TryRemove(storedKey, out _);
            if (region.Descriptor.Creator == null) return default(T);

            // The creator receives the caller's raw key, not the formatted string.
            var created = region.Descriptor.Creator(key);
            // Nothing is stored, so the next Get calls the creator again.
            if (created == null) return default(T);
            var value = (T)created;
            // A creator may have put the item itself; the stored one is kept then.
            if (region.Items.TryGetValue(storedKey, out entry) && entry.Expires > DateTime.UtcNow)
                return (T)entry.Value;
            // The lifetime runs from this moment.
            region.Store(storedKey, value);
            return value;
        }

        public void Put<T>(T value, object key)
        {
            // The default descriptor has no creator, a 5-minute lifetime and Convert.ToString
            // keys.
            var region = _regions.GetOrAdd(typeof(T), t => new Region(new CacheDescriptor(t)));
            // Overwrites any entry under that key and restarts its lifetime.
            region.Store(region.FormatKey(key), value);
        }

        public void RemoveByKey<T>(object key)
        {
            if (_regions.TryGetValue(typeof(T), out var region))
                region.Items.TryRemove(region.FormatKey(key), out _);
        }

        public int GetCount<T>()
        {
            if (!_regions.TryGetValue(typeof(T), out var region)) return 0;
            var now = DateTime.UtcNow;
            // Expired entries are counted out but stay in the dictionary.
            return region.Items.Values.Count(e => e.Expires > now);
        }

        private sealed class Region
        {
            public Region(ICacheDescriptor descriptor) => Descriptor = descriptor;

            public ICacheDescriptor Descriptor { get; }

            public ConcurrentDictionary<string, Entry> Items { get; } = new ConcurrentDictionary<string, Entry>();

            /// <summary>
            /// A null formatter result becomes the empty string, so all keys that format to null
            /// share one slot.
            /// </summary>
            public string FormatKey(object key) => (Descriptor.KeyFormatter ?? (k => Convert.ToString(k)))(key) ?? string.Empty;

            /// <summary>
            /// A zero or negative Lifetime stores an entry that the next Get already treats as
            /// expired.
            /// </summary>
            public void Store(string key, object value) =>
                Items[key] = new Entry(value, DateTime.UtcNow + Descriptor.Lifetime);
        }

        /// <summary>
        /// Immutable, so replacing an entry swaps value and expiry together for concurrent readers.
        /// </summary>
        private sealed class Entry
        {
            public Entry(object value, DateTime expires)
            {
                Value = value;
                Expires = expires;
            }

            public object Value { get; }

            public DateTime Expires { get; }
        }
    }
}
