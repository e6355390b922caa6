/*
 * Collects objects for bulk COM release: Infuse stacks a non-null object and hands it back, and
 * disposing the pool pops each one in reverse order and releases it if it is a COM object. Objects
 * marked through Protect may not be released by any pool; RecindProtectionAndRelease unmarks one
 * and releases it at once.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace braraVio.Outlook.Synchronisation.Managers.Interops
{
    internal class ComReleasePool : IComReleasePool, IDisposable
    {
        private readonly Stack<object> _comObjects = new Stack<object>();
        /// <summary>
        /// Static, so a Protect call made through one pool is seen by every pool instance.
        /// </summary>
        private static readonly HashSet<object> ProtectedObjects = new HashSet<object>();

        public virtual void Protect<T>(T obj)
        {
            ProtectedObjects.Add(obj);
        }

        public virtual bool IsProtected(object obj)
        {
            return ProtectedObjects.Contains(obj);
        }

        public virtual void RecindProtectionAndRelease<T>(T obj)
        {
            ProtectedObjects.Remove(obj);
            if (Marshal.IsComObject(obj))
            {
                Marshal.ReleaseComObject(obj);
            }
        }

        public virtual T Infuse<T>(T obj)
        {
            if (obj == null)
            {
                return default;
            }
            _comObjects.Push(obj);

            return obj;
        }

        void IDisposable.Dispose()
        {
            Drain();
        }

        private void Drain()
        {
            while (_comObjects.Count > 0)
            {
                object pooledObject = _comObjects.Pop();
                if (ProtectedObjects.Contains(pooledObject))
                {
                    // The throw ends the drain, leaving entries still on the stack unreleased.
                    throw new InvalidOperationException($"Attempted to release protected object {pooledObject}");
                }
                if (Marshal.IsComObject(pooledObject))
                {
                    Marshal.ReleaseComObject(pooledObject);
                }
            }
        }
    }
}
