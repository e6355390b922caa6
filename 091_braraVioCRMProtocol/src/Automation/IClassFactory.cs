using System;
using System.Runtime.InteropServices;

namespace braraVio.CRM.Protocol.Automation
{
    /// <summary>
    /// The system's IClassFactory: IUnknown-based, so the members keep the vtable's order.
    /// </summary>
    [ComImport, ComVisible(false), Guid(ComAutomationServer.IID_IClassFactory), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IClassFactory
    {
        [PreserveSig]
        int CreateInstance(IntPtr pUnkOuter, ref Guid riid, out IntPtr ppvObject);

        [PreserveSig]
        int LockServer(bool fLock);
    }
}
