/*
 * Public factory that resolves services by type and optional name; disposing it resets the shared
 * container, so the next factory created builds a new one.
 */
namespace braraVio.Outlook.Synchronisation.Factories
{
    using Contracts.Factories;
    using System;

    public class SyncingFactory : BaseFactory, ISyncingFactory, IDisposable
    {
        public SyncingFactory(Action<object> action) : base(action) { }

        public virtual T Instantiate<T>(string key = null) => GetService<T>(key);

        void IDisposable.Dispose()
        {
            ResetContainer();
        }
    }
}
