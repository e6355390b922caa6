/*
 * Wraps a managed Stream as a read-only COM IStream. Read, Seek and Stat pass through to the
 * stream, and results go to the out pointers only when they are non-null. Write and SetSize fail
 * with STG_E_ACCESSDENIED, Commit and Revert do nothing, and the remaining members throw
 * NotSupportedException.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using STATSTG = System.Runtime.InteropServices.ComTypes.STATSTG;

namespace braraVio.CRM.OneNote.AddIn
{
    /// <summary>
    /// Hands the content of a stream (a ribbon image) to OneNote as a COM IStream that can be read
    /// and sought from its start, but not written.
    /// </summary>
    public class ReadOnlyIStreamWrapper : IStream
    {
        private const int AccessDenied = unchecked((int)0x80030005);   // STG_E_ACCESSDENIED
        private readonly Stream _stream;

        public ReadOnlyIStreamWrapper(Stream stream)
        {
            _stream = stream ?? throw new ArgumentNullException(nameof(stream));
            // Rewinding means the first Read starts at byte 0. The stream must be seekable, or
            // this setter throws.
            _stream.Position = 0;
        }

        public void Read(byte[] pv, int cb, IntPtr pcbRead)
        {
            // Read can return fewer bytes than cb; it returns 0 at the end of the stream.
            int read = _stream.Read(pv, 0, cb);
            if (pcbRead != IntPtr.Zero) Marshal.WriteInt32(pcbRead, read);
        }

        public void Seek(long dlibMove, int dwOrigin, IntPtr plibNewPosition)
        {
            // The cast relies on STREAM_SEEK_SET, CUR and END (0, 1, 2) matching Begin, Current
            // and End.
            long position = _stream.Seek(dlibMove, (SeekOrigin)dwOrigin);
            if (plibNewPosition != IntPtr.Zero) Marshal.WriteInt64(plibNewPosition, position);
        }

        public void Stat(out STATSTG pstatstg, int grfStatFlag)
        {
            pstatstg = new STATSTG { type = 2 /* STGTY_STREAM */, cbSize = _stream.Length, grfMode = 0 /* STGM_READ */ };
        }

        public void Write(byte[] pv, int cb, IntPtr pcbWritten) => throw new COMException("The stream is read-only.", AccessDenied);
        public void SetSize(long libNewSize) => throw new COMException("The stream is read-only.", AccessDenied);
        public void CopyTo(IStream pstm, long cb, IntPtr pcbRead, IntPtr pcbWritten) => throw new NotSupportedException();
        public void Commit(int grfCommitFlags) { }
        public void Revert() { }
        public void LockRegion(long libOffset, long cb, int dwLockType) => throw new NotSupportedException();
        public void UnlockRegion(long libOffset, long cb, int dwLockType) => throw new NotSupportedException();
        public void Clone(out IStream ppstm) => throw new NotSupportedException();
    }
}
