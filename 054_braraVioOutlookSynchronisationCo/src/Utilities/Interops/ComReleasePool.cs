namespace braraVio.Outlook.Synchronisation.Common.Utilities.Interops
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Releases COM objects collected during a using block in reverse order of collection, refusing
    /// any object marked protected.
    /// </summary>
    public sealed class ComReleasePool : IDisposable
    {
        /// <summary>
        /// Shared by every pool and not locked, so protection must be changed from one thread.
        /// </summary>
        private static readonly HashSet<object> ProtectedObjects = new HashSet<object>();

        public static void Protect<T>(T obj)
        {
            if (ProtectedObjects.Contains(obj))
            {
                return;
            }

            ProtectedObjects.Add(obj);
        }

        public static bool IsProtected(object obj)
        {
            return ProtectedObjects.Contains(obj);
        }

        public static void RecindProtectionAndRelease<T>(T obj)
        {
            // Removal comes first so the object is no longer shielded when released.
            ProtectedObjects.Remove(obj);

            if (Marshal.IsComObject(obj))
            {
                Marshal.ReleaseComObject(obj);
            }
        }

        private readonly Stack<object> _comObjects = new Stack<object>();

        /// <summary>
        /// Null is not recorded, so a pool can wrap calls that may return nothing.
        /// </summary>
        public T Infuse<T>(T obj)
        {
            if (obj == null)
            {
                return default(T);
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
                var obj = _comObjects.Pop();

                // Throws before releasing; objects still on the stack stay unreleased.
                if (ProtectedObjects.Contains(obj))
                {
                    throw new InvalidOperationException(string.Format("Attempted to release protected object {0}", obj));
                }
                if (Marshal.IsComObject(obj))
                {
                    Marshal.ReleaseComObject(obj);
                }
            }
        }
    }
}
