/*
 * Loads an OLE compound file from a byte array and lists its top-level elements. The bytes are
 * copied into a memory-backed ILockBytes and checked to be a storage. They are then opened as a
 * root IStorage, which stays in _storage and is registered with ReferenceManager. Enumeration
 * fills StreamStatistics and SubStorageStatistics by element name, and GetStreamBytes and
 * GetStreamAsString open streams by those names. ProvideHeader and SaveAs log their failures and
 * rethrow them.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using STATSTG = System.Runtime.InteropServices.ComTypes.STATSTG;
using System.Text;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop.Utilities;

namespace braraVio.Common.Interop.OrgDb
{
    public class StoredDocument
    {
        private DocumentHeader _docHdr;
        private DocumentHeader _prevDocHdr;
        private bool _isHeaderValid;
        private bool _isILockBytes;
        private long _accessMode;
        private string _linkName;

        private bool _sessionCanWrite;
        private bool _sessionSnapshot;

        private Guid _recordOid;
        private int _deleteOptions;
        private Guid _recordOidSaved;
        private bool _isVisible;
        private bool _isSaving;
        private bool _isFullttextDirty;
        private bool _isPictureCacheValid;

        private OleClientSite _oleClientSite;

        /// <summary>
        /// The root storage opened by the constructor; every stream read goes through it.
        /// </summary>
        private NativeMethods.IStorage _storage;
        private NativeMethods.ILockBytes _lockBytes;

        /// <summary>
        /// Filled once by LoadStorage and keyed by element name; the stored cbSize later sets the
        /// size of each read.
        /// </summary>
        public Dictionary<string, STATSTG> StreamStatistics = new Dictionary<string, STATSTG>();
        public Dictionary<string, STATSTG> SubStorageStatistics = new Dictionary<string, STATSTG>();


        /// <summary>
        /// A null buffer is rejected. A buffer that is not a compound storage throws
        /// ArgumentException. A failure after that releases the opened storage and is rethrown to
        /// the caller.
        /// </summary>
        public StoredDocument(byte[] buffer)
        {
            Guard.ArgumentNotNull(buffer, "buffer");

            NativeMethods.IStorage storage = null;
            NativeMethods.ILockBytes lb = null;
            try
            {
                // IntPtr.Zero asks for a fresh memory block, and true frees that block when the
                // last ILockBytes reference is released.
                NativeMethods.CreateILockBytesOnHGlobal(IntPtr.Zero, true, out lb);
                // Writes the whole buffer at offset 0, so the block grows to buffer.Length bytes.
                lb.WriteAt(0, buffer, buffer.Length, null);
                if (NativeMethods.StgIsStorageILockBytes(lb) != NativeMethods.S_OK)
                    throw new ArgumentException("The provided stream is not a valid IStorage", "buffer");

                // No read or write mode is given and STGM_READ is zero, so the storage opens
                // read-only.
                NativeMethods.StgOpenStorageOnILockBytes(lb, null,
                    NativeMethods.STGM.SHARE_DENY_WRITE,
                    IntPtr.Zero, 0, out storage);
                LoadStorage(storage);
            }
            catch
            {
                // Only the storage is released here; the byte array is released in finally on
                // every path.
                if (storage != null)
                    Marshal.ReleaseComObject(storage);
                throw;
            }
            finally
            {
                // On success the storage holds its own reference to the byte array, so releasing
                // this one does not free the data.
                if (lb != null)
                    Marshal.ReleaseComObject(lb);
            }
        }

        public bool IsUrl
        {
            get
            {
                // A null or empty link name means the document is not a URL, and the header is
                // never read.
                if (string.IsNullOrEmpty(_linkName))
                    return false;

                // True when the header class id equals GuidHtmlDocument or when the PathIsURL
                // check accepts the link text.
                return _docHdr.UserClsId == DocumentHeader.GuidHtmlDocument ||
                       NativeMethods.PathIsURL(_linkName);
            }
        }

        private void LoadStorage(NativeMethods.IStorage storage)
        {
            _storage = storage;
            ReferenceManager.AddItem(_storage);

            NativeMethods.IEnumSTATSTG enumera = null;
            try
            {
                // Lists only the direct children of the root; nested storages are recorded but not
                // entered.
                storage.EnumElements(0, IntPtr.Zero, 0, out enumera);

                while (true)
                {
                    uint pceltFetched;

                    // retrieve next item
                    var rgelt = new STATSTG[1];
                    // Fetches one element per call, and fewer than one coming back ends the
                    // enumeration.
                    enumera.Next(1, rgelt, out pceltFetched);
                    if (pceltFetched != 1) break;

                    var receivedItemStatistics = rgelt[0];

                    // 1 = storage, 2 = stream
                    switch (receivedItemStatistics.type)
                    {
                        // Element types other than 1 and 2 match no case and are skipped.
                        case 1:
                            SubStorageStatistics.Add(receivedItemStatistics.pwcsName,
                                receivedItemStatistics);
                            break;

                        case 2:
                            StreamStatistics.Add(receivedItemStatistics.pwcsName,
                                receivedItemStatistics);
                            break;
                    }
                }
            }
            finally
            {
                // Releases the enumerator even if Next or a dictionary Add throws.
                if (enumera != null) Marshal.ReleaseComObject(enumera);
            }
        }

        public static StoredDocument FromStream(Stream stream)
        {
            // Reading Length needs a seekable stream, and that length sets the buffer size.
            byte[] buffer = new byte[stream.Length];
            stream.Read(buffer, 0, buffer.Length);
            return new StoredDocument(buffer);
        }

        public byte[] GetStreamBytes(string streamName)
        {
            // Throws KeyNotFoundException for a name that was not among the top-level streams at
            // load time.
            var statstg = StreamStatistics[streamName];

            byte[] b;

            IStream s = null;
            try
            {
                // Compound files require SHARE_EXCLUSIVE when opening a stream, and with no read
                // or write flag the stream opens for reading.
                s = _storage.OpenStream(statstg.pwcsName, IntPtr.Zero,
                    NativeMethods.STGM.SHARE_EXCLUSIVE, 0);
                // Example: a stream listed with cbSize 512 gets a 512-byte array, which is filled
                // by one Read call.
                b = new byte[statstg.cbSize];
                s.Read(b, b.Length, IntPtr.Zero);
            }
            finally
            {
                if (s != null)
                    Marshal.ReleaseComObject(s);
            }
            return b;
        }

        public string GetStreamAsString(string streamName, Encoding streamEncoding)
        {
            // This StreamReader constructor still detects byte order marks, so a BOM in the data
            // overrides streamEncoding.
            var sr = new StreamReader(new MemoryStream(GetStreamBytes(streamName)), streamEncoding);
            var result = sr.ReadToEnd();
            sr.Close();

            return result;
        }


        public void ProvideHeader(ProvideHeaderOptions options)
        {
            _logger.Debug("Provide header with options '{0}'", options);

            try
            {
                // Both flags are reset on each call, before the option checks.
                _isILockBytes = false;

                _sessionCanWrite = false;

                if (_isILockBytes || _lockBytes != null)
                {
                    // Flags combine by OR. For example, Snapshot|Readwrite is 0x09, and masking it
                    // with PHO_SNAPSHOT gives 0x01, so the first test passes.
                    if ((options & ProvideHeaderOptions.PHO_SNAPSHOT) == ProvideHeaderOptions.PHO_SNAPSHOT ||
                        (_sessionSnapshot && (options & ProvideHeaderOptions.PHO_READWRITE) != ProvideHeaderOptions.PHO_READWRITE) ||
                        _sessionCanWrite)
                    {
                        if (!_isHeaderValid)
                        {
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Logs the options for context, then rethrows with the original stack.
                _logger.Error(e, "FAILED providing the header with options '{0}'!", options);
                throw;
            }
        }

        public void SaveAs(string filename, DocSaveAs options)
        {
            Guard.ArgumentNotNull(filename, nameof(filename));

            try
            {
                // The header is requested in snapshot mode before the save options are looked at.
                ProvideHeader(ProvideHeaderOptions.PHO_SNAPSHOT);

                if (options != DocSaveAs.ORGDB_DOCSAVEAS_SHORTCUT)
                {
                    if (IsUrl)
                        throw new ArgumentException("INVALID: SaveAsShortcut requested and document is an URL!");
                }
            }
            catch (Exception e)
            {
                // Logged and then rethrown unchanged. An ArgumentNullException from the Guard is
                // thrown before this try and is not logged.
                _logger.Error(e, "FAILED saving the document!");
                throw;
            }
        }

        public void SaveIfDirty()
        {
        }

        #region logger methods and variable

        static readonly ILog _logger = LoggerExtensions.Logger(typeof(StoredDocument));

        #endregion
    }

    /// <summary>
    /// Each value has two names, an upper-case one and a Pascal-case one, with equal values, so
    /// either name can be used.
    /// </summary>
    public enum DocSaveAs
    {
        ORGDB_DOCSAVEAS_FILE = 0,
        SaveAsFile = 0,
        ORGDB_DOCSAVEAS_SHORTCUT = 1,
        SaveAsShortcut = 1
    }

    public enum OrgDbDocType
    {
        OrgDbDocEmbedded = 0,
        ORGDB_DOC_EMBEDDED = 0,
        OrgDbDocLinked = 1,
        ORGDB_DOC_LINKED = 1,
        OrgDbDocPacked = 2,
        ORGDB_DOC_PACKED = 2
    }

    /// <summary>
    /// Verbs other than the primary one use negative numbers, and each value is listed under two
    /// names.
    /// </summary>
    public enum OrgDbStdVerbs
    {
        OrgDbStdVerbPrimary = 0,
        ORGDB_STDVERB_PRIMARY = 0,
        OrgDbStdVerbShow = -1,
        ORGDB_STDVERB_SHOW = -1,
        OrgDbStdVerbOpen = -2,
        ORGDB_STDVERB_OPEN = -2,
        OrgDbStdVerbHide = -3,
        ORGDB_STDVERB_HIDE = -3,
        OrgDbStdVerbUiActivate = -4,
        ORGDB_STDVERB_UIACTIVATE = -4,
        OrgDbStdVerbInplaceActivate = -5,
        ORGDB_STDVERB_INPLACEACTIVATE = -5,
        OrgDbStdVerbDiscardUndoState = -6,
        ORGDB_STDVERB_DISCARDUNDOSTATE = -6
    }

    /// <summary>
    /// Values are single bits so they can be combined; the zero value cannot be detected by
    /// masking.
    /// </summary>
    [Flags]
    public enum ProvideHeaderOptions
    {
        PHO_NORMAL = 0,
        Normal = 0,
        PHO_SNAPSHOT = 0x01,
        Snapshot = 0x01,
        PHO_EMPTYLINK = 0x02,
        EmptyLink = 0x02,
        PHO_READONLY = 0x04,
        Readonly = 0x04,
        PHO_READWRITE = 0x08,
        Readwrite = 0x08
    }
}
