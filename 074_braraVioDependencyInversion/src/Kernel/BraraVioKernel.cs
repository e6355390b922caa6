/*
 * Stores components in a concurrent dictionary keyed by string and returns them from Resolve.
 * Resolving a key that was never registered throws ArgumentException.
 */
using System;
using System.Collections.Concurrent;

namespace braraVio.DependencyInversion.Kernel
{
    internal class BraraVioKernel : IBraraVioKernel
    {
        private readonly ConcurrentDictionary<string, object> _components;

        public BraraVioKernel()
        {
            _components = [];
        }

        public IBraraVioKernel Register(object component, string key)
        {
            ArgumentNullException.ThrowIfNull(component, key);
            // GetOrAdd leaves an existing entry in place, so a second Register under key "a" still
            // resolves to the first object.
            _components.GetOrAdd(key, component);
            
            return this;
        }

        public object Resolve(string key)
        {
            if (!_components.ContainsKey(key))
                throw new ArgumentException(
                    $@"There is no instance of a component with the type {key} for resolving!");

            if (!_components.TryGetValue(key, out object? result))
                throw new InvalidOperationException(
                    $@"The instance of a component with the type {key} equal null!");

            return result;
        }

        void IDisposable.Dispose()
        {
            _components.Clear();
            GC.SuppressFinalize(this);
        }
    }
}
