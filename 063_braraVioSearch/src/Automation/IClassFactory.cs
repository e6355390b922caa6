/*
 * Imports the standard COM IClassFactory interface by its well-known IID, so native class
 * factories can be called from managed code.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace braraVio.Search.Automation
{
    [ComImport]
    [ComVisible(false)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("00000001-0000-0000-C000-000000000046")]
    interface IClassFactory
    {
		/// <summary>
		/// Failures come back as raw HRESULT ints, not exceptions.
		/// </summary>
		[PreserveSig]
		int CreateInstance(
            IntPtr pUnkOuter,
            ref Guid riid,
			out IntPtr ppvObject);

        [PreserveSig]
        int LockServer(
            bool fLock);
    }
}
