/*
 * Tracks COM objects for release. Infuse pushes objects onto a per-instance stack that Dispose
 * drains and releases, while a static protected set, shared by all instances, marks objects that
 * must not be released that way.
 */
namespace braraVio.Outlook.Synchronisation.Managers.Interops
{
    using Contracts.Managers.Interops;
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;

    internal class ComObjectManager : IComObjectManager, IDisposable
    {
        private readonly Stack<object> _comObjects = new Stack<object>();
        /// <summary>
        /// Static, so an object protected through one manager counts as protected in every other
        /// manager.
        /// </summary>
        private static readonly HashSet<object> ProtectedObjects = new HashSet<object>();

        #region Methods

        public virtual void Protect<T>(T obj)
        {
            if (ProtectedObjects.Contains(obj))
            {
                return; // Object is already protected
            }
            ProtectedObjects.Add(obj);
        }

        public virtual bool IsProtected(object obj)
        {
            return ProtectedObjects.Contains(obj);
        }

        /// <summary>
        /// Protection is removed first, so a later Drain that meets the same object will not throw;
        /// objects that are not COM objects are only unprotected.
        /// </summary>
        public virtual void RecindProtectionAndRelease<T>(T obj)
        {   
            ProtectedObjects.Remove(obj);   // Remove the object from the protected list
            if (Marshal.IsComObject(obj))   // Perform the release
            {
                Marshal.ReleaseComObject(obj);
            }
        }

        /// <summary>
        /// Returns its argument, so a call can wrap an expression and still register the object for
        /// release at disposal.
        /// </summary>
        public virtual T Infuse<T>(T obj)
        {
            _comObjects.Push(obj);
            return obj;
        }

        void IDisposable.Dispose()
        {
            Drain();
        }

        private void Drain()
        {
            // Pops in reverse order of Infuse; the first protected object throws and leaves every
            // object below it on the stack unreleased.
            while (_comObjects.Count > 0)
            {
                var obj = _comObjects.Pop();

                if (ProtectedObjects.Contains(obj))
                {
                    var msg = string.Format("Attempted to release protected object {0}", obj);
                    throw new InvalidOperationException(msg);
                }

                if (Marshal.IsComObject(obj))
                {
                    Marshal.ReleaseComObject(obj);
                }
            }
        }

        #endregion
    }
}
