using System;

namespace braraVio.Common.Cache
{
    /// <summary>
    /// A cache of items by type and key, each item valid for its type's lifetime.
    /// </summary>
    public interface IBraraVioCache
    {
        bool IsRegistered(Type type);

        void RegisterCache<T>();

        void RegisterCache<T>(ICacheDescriptor descriptor);

        T Get<T>(object key);

        void Put<T>(T value, object key);

        void RemoveByKey<T>(object key);

        int GetCount<T>();
    }
}
