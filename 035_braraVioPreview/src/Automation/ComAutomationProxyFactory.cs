/*
 * Hands out ComAutomationProxy objects to COM clients. CreateInstance refuses aggregation and
 * accepts a request for the class, IDispatch or IUnknown. For those it returns the interface
 * pointer of a new proxy's IComAutomationProxy. LockServer passes lock and unlock requests on to
 * the ComAutomationServer given at construction.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.Preview.Automation
{
    /// <summary>
    /// The class object that ComAutomationServer registers: every CreateInstance gives the COM
    /// client a new proxy; LockServer moves the server's reference count.
    /// </summary>
    public sealed class ComAutomationProxyFactory : IClassFactory
    {
        public const int CLASS_E_NOAGGREGATION = unchecked((int)0x80040110);
        public const int E_NOINTERFACE = unchecked((int)0x80004002);

        private readonly ComAutomationServer _server;

        public ComAutomationProxyFactory(ComAutomationServer server)
        {
            _server = server;
        }

        public int CreateInstance(IntPtr pUnkOuter, ref Guid riid, out IntPtr ppvObject)
        {
            ppvObject = IntPtr.Zero;

            // A non-zero outer unknown means the caller wants to aggregate the proxy, which is
            // refused while ppvObject stays zero.
            if (pUnkOuter != IntPtr.Zero)
            {
                Marshal.ThrowExceptionForHR(CLASS_E_NOAGGREGATION);
            }

            if (riid == new Guid(ComAutomationServer.ClassCLSID) ||
                riid == new Guid(ComAutomationServer.IID_IDispatch) ||
                riid == new Guid(ComAutomationServer.IID_IUnknown))
            {
                // Each call builds a new proxy, so each client gets its own database manager.
                ppvObject = Marshal.GetComInterfaceForObject(new ComAutomationProxy(), typeof(IComAutomationProxy));
            }
            else
            {
                Marshal.ThrowExceptionForHR(E_NOINTERFACE);
            }

            // Reached only on success, because ThrowExceptionForHR throws for both failure codes
            // above.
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
    }
}
