/*
 * Tracks objects so they can be released in bulk when the pool is disposed. Instances keep a stack
 * of registered objects, and Drain releases them in reverse order of registration. A static set
 * shared by all pools marks objects that Drain must not release.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;

namespace braraVio.ePost.Contracts
{
    public sealed class ComReleasePool : IDisposable
    {
        /// <summary>
        /// Shared by every pool, so protecting an object affects every pool's Drain.
        /// </summary>
        private static readonly HashSet<object> ProtectedObjects =
            new HashSet<object>();

        private readonly Stack<object> _comObjects = new Stack<object>();

        public void Dispose()
        {
            Drain();
        }

        public static void Protect<T>(T obj)
        {
            if (ProtectedObjects.Contains(obj)) return;
            ProtectedObjects.Add(obj);
        }

        public static bool IsProtected(object obj)
        {
            return ProtectedObjects.Contains(obj);
        }

        /// <summary>
        /// Removes the protection even if the object was never protected, and releases it only if
        /// it is a COM object.
        /// </summary>
        public static void RecindProtectionAndRelease<T>(T obj)
        {
            ProtectedObjects.Remove(obj);
            if (Marshal.IsComObject(obj))
            {
                Marshal.ReleaseComObject(obj);
            }
        }

        public T Infuse<T>(T obj)
        {
            // Null is not registered when T is a reference or nullable type; value types are boxed
            // and pushed.
            if (default(T) == null && Equals(obj, null))
            {
                return default(T);
            }

            _comObjects.Push(obj);
            return obj;
        }

        public void Drain()
        {
            // Pops in LIFO order, so the last object infused is released first.
            while (_comObjects.Count > 0)
            {
                // Get the next object on the stack of registered COM objects
                object obj = _comObjects.Pop();

                // Throws after the object has been popped; objects still on the stack stay
                // registered.
                if (ProtectedObjects.Contains(obj))
                {
                    string message = string.Format(
                        "Attempted to release protected object {0}", obj);
                    throw new InvalidOperationException(message);
                }

                // COM objects need to be manually released
                if (Marshal.IsComObject(obj))
                {
                    Marshal.ReleaseComObject(obj);
                }
            }
        }
    }
}
