/*
 * Wraps a private kernel that stores components by string key, and runs installers against itself
 * so that they can call Register. Each installer type runs at most once per container. Install and
 * Register return the container for chaining.
 */
using System;
using System.Collections.Generic;
using braraVio.DependencyInversion.Kernel;
using braraVio.DependencyInversion.Registration;

namespace braraVio.DependencyInversion.Container
{
    public class BraraVioContainer : IBraraVioContainer
    {
        private readonly IBraraVioKernel _kernel = new BraraVioKernel();
        private readonly IDictionary<Type, IBraraVioInstaller> _cache =
            new Dictionary<Type, IBraraVioInstaller>();

        public IBraraVioContainer Install(params IBraraVioInstaller[] installers)
        {
            ArgumentNullException.ThrowIfNull(installers);

            if (installers.Length is 0)
                return this;

            foreach (IBraraVioInstaller installer in installers)
            {
                // Skips an installer whose concrete type has already run, even when it is a
                // different instance.
                if (_cache.ContainsKey(installer.GetType())) continue;
                
                installer.Install(this);
                // Added only after Install returns, so an installer that throws is not recorded
                // and can be retried.
                _cache.Add(installer.GetType(), installer);
            }

            return this;
        }

        public IBraraVioContainer Register(object component, string key)
        {
            _kernel.Register(component, key);

            return this;
        }

        public object Resolve(string key)
        {
            return _kernel.Resolve(key);
        }

        void IDisposable.Dispose()
        {
            _cache.Clear();
            GC.SuppressFinalize(this);
        }
    }
}
