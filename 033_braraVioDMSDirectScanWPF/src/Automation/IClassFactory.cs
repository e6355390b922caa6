/*
 * Declares the COM IClassFactory contract under its standard interface ID so that a managed
 * factory can be passed to CoRegisterClassObject.
 */
using System;
using System.Security;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.DMS_DirectScanWPF.Automation
{
	[ComVisible(false)]
	[Guid(ComAutomationServer.IID_IClassFactory)]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[ComImport]
	interface IClassFactory
	{
		/// <summary>
		/// PreserveSig keeps the int return value as the raw HRESULT.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig)]
		int CreateInstance(IntPtr pUnkOuter, ref Guid riid, out IntPtr ppvObject);

		[MethodImpl(MethodImplOptions.PreserveSig)]
		int LockServer(bool fLock);
	}
}
