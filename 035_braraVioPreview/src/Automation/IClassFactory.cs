/*
 * Declares the COM IClassFactory contract for managed callers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Preview.Automation
{
    [ComVisible(false), Guid(ComAutomationServer.IID_IClassFactory), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [ComImport]
    interface IClassFactory
    {
        /// <summary>
        /// PreserveSig keeps the HRESULT as the int return instead of turning failures into
        /// exceptions.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        int CreateInstance(IntPtr pUnkOuter, ref Guid riid, out IntPtr ppvObject);

        [MethodImpl(MethodImplOptions.PreserveSig)]
        int LockServer(bool fLock);
    }
}
