/*
 * Declares the COM types that the OLE document readers use to walk a compound file. IStorage opens
 * child streams and storages, and EnumElements hands out an IEnumSTATSTG that lists the children
 * as STATSTG records. STGM values set access and sharing for each open. Calls that fail throw
 * COMException, except the enumerator's PreserveSig methods, which return their HRESULT.
 */
using System;
using System.Runtime.InteropServices;
using IStream = System.Runtime.InteropServices.ComTypes.IStream;
using FILETIME = System.Runtime.InteropServices.ComTypes.FILETIME;
using STATSTG = System.Runtime.InteropServices.ComTypes.STATSTG;

namespace braraVio.Common.Interop.Utilities
{
    /// <summary>
    /// The Windows structured-storage API (ole32) that the OLE document readers use: the IStorage and
    /// IEnumSTATSTG interfaces and the STGM access flags.
    /// </summary>
    public static partial class NativeMethods
    {
        /// <summary>
        /// Values are OR-ed: one access value plus one sharing value. Read is 0, so Read |
        /// ShareExclusive is 0x10.
        /// </summary>
        [Flags]
        public enum STGM
        {
            Read = 0x00000000,
            Write = 0x00000001,
            ReadWrite = 0x00000002,
            ShareDenyNone = 0x00000040,
            ShareDenyRead = 0x00000030,
            ShareDenyWrite = 0x00000020,
            ShareExclusive = 0x00000010,
            /// <summary>
            /// Uppercase aliases carry the same bits as the named sharing values.
            /// </summary>
            SHARE_DENY_WRITE = ShareDenyWrite,
            SHARE_EXCLUSIVE = ShareExclusive
        }

        /// <summary>
        /// The methods must stay in vtable order after IUnknown; moving or inserting one sends
        /// every later call to the wrong slot.
        /// </summary>
        [ComImport, Guid("0000000b-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        public interface IStorage
        {
            IStream CreateStream([MarshalAs(UnmanagedType.LPWStr)] string pwcsName, STGM grfMode, int reserved1, int reserved2);

            IStream OpenStream([MarshalAs(UnmanagedType.LPWStr)] string pwcsName, IntPtr reserved1, STGM grfMode, int reserved2);

            IStorage CreateStorage([MarshalAs(UnmanagedType.LPWStr)] string pwcsName, STGM grfMode, int reserved1, int reserved2);

            IStorage OpenStorage([MarshalAs(UnmanagedType.LPWStr)] string pwcsName, IStorage pstgPriority, STGM grfMode, IntPtr snbExclude, int reserved);

            void CopyTo(int ciidExclude, [MarshalAs(UnmanagedType.LPArray)] Guid[] rgiidExclude, IntPtr snbExclude, IStorage pstgDest);

            void MoveElementTo([MarshalAs(UnmanagedType.LPWStr)] string pwcsName, IStorage pstgDest, [MarshalAs(UnmanagedType.LPWStr)] string pwcsNewName, int grfFlags);

            void Commit(int grfCommitFlags);

            void Revert();

            /// <summary>
            /// The reserved arguments are passed as 0 and IntPtr.Zero.
            /// </summary>
            void EnumElements(int reserved1, IntPtr reserved2, int reserved3, out IEnumSTATSTG ppenum);

            void DestroyElement([MarshalAs(UnmanagedType.LPWStr)] string pwcsName);

            void RenameElement([MarshalAs(UnmanagedType.LPWStr)] string pwcsOldName, [MarshalAs(UnmanagedType.LPWStr)] string pwcsNewName);

            void SetElementTimes([MarshalAs(UnmanagedType.LPWStr)] string pwcsName, ref FILETIME pctime, ref FILETIME patime, ref FILETIME pmtime);

            void SetClass(ref Guid clsid);

            void SetStateBits(int grfStateBits, int grfMask);

            void Stat(out STATSTG pstatstg, int grfStatFlag);
        }

        [ComImport, Guid("0000000d-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        public interface IEnumSTATSTG
        {
            /// <summary>
            /// Returns S_OK when all celt records were fetched and S_FALSE when fewer were, so
            /// callers loop while the result is 0 and read only pceltFetched entries.
            /// </summary>
            [PreserveSig]
            int Next(uint celt, [MarshalAs(UnmanagedType.LPArray), Out] STATSTG[] rgelt, out uint pceltFetched);

            [PreserveSig]
            int Skip(uint celt);

            /// <summary>
            /// Restarts the enumeration at the first element.
            /// </summary>
            void Reset();

            IEnumSTATSTG Clone();
        }
    }
}
