/*
 * Counts references to a site that wraps one StoredDocument and can ask it to save. The
 * constructor takes the first reference. When the count falls to zero the site is marked disposed,
 * after which AddRef and Release both throw.
 */
using System;

namespace braraVio.Common.Interop.OrgDb
{
    public class OleClientSite : IDisposable
    {
        private StoredDocument _document;
        private int _refCount;

        public bool IsDisposed { get; private set; }

        public void AddRef()
        {
            if (IsDisposed) throw new InvalidOperationException("Opject is already disposed!");

            _refCount++;
        }

        /// <summary>
        /// Example: after construction the count is 1, AddRef makes it 2, and two Release calls
        /// return 1 then 0, the second one disposing the site.
        /// </summary>
        public int Release()
        {
            if (IsDisposed) throw new InvalidOperationException("Opject is already disposed!");

            _refCount--;
            if (_refCount == 0)
                Dispose(true);
            return _refCount;
        }


        public void SaveObject()
        {
            if (_document == null) throw new InvalidOperationException("No document assigned!");

            // Only AccessViolationException from the save is swallowed; any other exception
            // reaches the caller.
            try
            {
                _document.SaveIfDirty();
            }
            catch (AccessViolationException)
            {
                // nop
            }
        }


        public void Dispose()
        {
            Dispose(true);
            // Keeps the finalizer from running after explicit disposal; disposal through Release
            // skips this, so the finalizer later sees IsDisposed and only clears the document.
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (IsDisposed) return;
            if (disposing)
            {
            }

            IsDisposed = true;
        }

        public OleClientSite(StoredDocument document)
        {
            // The count starts at 1 for whoever creates the site.
            AddRef();
            _document = document;
        }

        /// <summary>
        /// The finalizer drops the document and calls Release. If the site was already disposed,
        /// Release is skipped.
        /// </summary>
        ~OleClientSite()
        {
            ReleaseDocRef();
        }

        private void ReleaseDocRef()
        {
            _document = null;
            // The check is needed because Release throws once the site is disposed.
            if (!IsDisposed) Release();
        }
    }

    internal class ReferenceManager
    {
        /// <summary>
        /// A single shared instance whose list is guarded by locking the instance itself; the
        /// Contains checks keep each object listed once.
        /// </summary>
        private static readonly ReferenceManager _instance = new ReferenceManager();
        private readonly System.Collections.Generic.List<object> _trackingObjects = new System.Collections.Generic.List<object>();

        public static void AddItem(object track)
        {
            lock (_instance)
            {
                if (!_instance._trackingObjects.Contains(track))
                {
                    _instance._trackingObjects.Add(track);
                }
            }
        }

        public static void RemoveItem(object track)
        {
            lock (_instance)
            {
                if (_instance._trackingObjects.Contains(track))
                {
                    _instance._trackingObjects.Remove(track);
                }
            }
        }

        ~ReferenceManager()
        {
            // Hands each object still listed to ReleaseIfComObject with false.
            foreach (var o in _trackingObjects)
            {
                o.ReleaseIfComObject(false);
            }
        }
    }
}
