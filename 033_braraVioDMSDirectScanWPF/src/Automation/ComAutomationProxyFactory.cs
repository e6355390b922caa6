/*
 * Implements the COM class factory that the automation server registers. Each CreateInstance call
 * builds a new Application and returns its IComAutomationProxy pointer, while LockServer passes
 * lock and unlock requests to the owning server's counter.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.DMS_DirectScanWPF.Automation
{
    public sealed class ComAutomationProxyFactory : IClassFactory 
    {
        public const int CLASS_E_NOAGGREGATION = unchecked((int)0x80040110);
        public const int E_NOINTERFACE = unchecked((int)0x80004002);

        private readonly ComAutomationServer _server;

        public int CreateInstance(IntPtr pUnkOuter, ref Guid riid, out IntPtr ppvObject)
        {
            ppvObject = IntPtr.Zero;

            // Aggregation isn't supported
            if (pUnkOuter != IntPtr.Zero)
			{
				Marshal.ThrowExceptionForHR(CLASS_E_NOAGGREGATION);
			}

            // Pass back the managed class as the receiving interface pointer
            if (riid == new Guid(Application.ClassId) || riid == new Guid(ComAutomationServer.IID_IDispatch) || riid == new Guid(ComAutomationServer.IID_IUnknown))
            {
                var controlInterfacePointer = Marshal.GetComInterfaceForObject(new Application(),typeof(IComAutomationProxy));
                ppvObject = controlInterfacePointer;
            }
            else
            {
                Marshal.ThrowExceptionForHR(E_NOINTERFACE);
            }

            return 0;
        }

        public int LockServer(bool fLock) 
        {
            if (fLock) 
            {
                _server.Increment();
            }
            else 
            {
                _server.Decrement();
            }

            return 0;
        }

        public ComAutomationProxyFactory(ComAutomationServer server) 
        {
            _server = server;
        }
    }
}
