/*
 * Declares ole32's byte array on global memory and the calls that test and open a compound-file
 * storage on it. A caller creates the array with CreateILockBytesOnHGlobal, may check it with
 * StgIsStorageILockBytes, then opens it as an IStorage with StgOpenStorageOnILockBytes. Each call
 * returns an HRESULT compared against S_OK.
 */
using System;
using System.Runtime.InteropServices;
using STATSTG = System.Runtime.InteropServices.ComTypes.STATSTG;

namespace braraVio.Common.Interop.Utilities
{
    /// <summary>
    /// Structured storage in memory (ole32 ILockBytes on an HGLOBAL) and shlwapi's URL test, which
    /// the stored-document reader (081) uses.
    /// </summary>
    public static partial class NativeMethods
    {
        /// <summary>
        /// StgIsStorageILockBytes returns this when the bytes hold a storage and S_FALSE (1) when
        /// they do not.
        /// </summary>
        public const int S_OK = 0;

        [ComImport, Guid("0000000a-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
        public interface ILockBytes
        {
            /// <summary>
            /// pcbRead is a one-element array that receives the count actually read.
            /// </summary>
            void ReadAt(long ulOffset, [Out, MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 2)] byte[] pv, int cb, [Out, MarshalAs(UnmanagedType.LPArray)] int[] pcbRead);

            void WriteAt(long ulOffset, [MarshalAs(UnmanagedType.LPArray, SizeParamIndex = 2)] byte[] pv, int cb, [Out, MarshalAs(UnmanagedType.LPArray)] int[] pcbWritten);

            void Flush();

            void SetSize(long cb);

            void LockRegion(long libOffset, long cb, int dwLockType);

            void UnlockRegion(long libOffset, long cb, int dwLockType);

            void Stat(out STATSTG pstatstg, int grfStatFlag);
        }

        /// <summary>
        /// Passing IntPtr.Zero lets ole32 allocate the memory; with fDeleteOnRelease true it is
        /// freed when the last reference goes.
        /// </summary>
        [DllImport("ole32.dll")]
        public static extern int CreateILockBytesOnHGlobal(IntPtr hGlobal, [MarshalAs(UnmanagedType.Bool)] bool fDeleteOnRelease, out ILockBytes ppLkbyt);

        [DllImport("ole32.dll")]
        public static extern int StgIsStorageILockBytes(ILockBytes plkbyt);

        [DllImport("ole32.dll")]
        public static extern int StgOpenStorageOnILockBytes(ILockBytes plkbyt, IStorage pStgPriority, STGM grfMode, IntPtr snbExclude, int reserved, out IStorage ppstgOpen);

        [DllImport("shlwapi.dll", CharSet = CharSet.Unicode)]
        [return: MarshalAs(UnmanagedType.Bool)]
        public static extern bool PathIsURL(string pszPath);
    }
}
