/*
 * Creates automation proxy objects for COM clients that activate the class from this server
 * process. Each CreateInstance call returns a new ComAutomationProxy as an IComAutomationProxy
 * pointer, and LockServer passes lock counts on to the ComAutomationServer given in the
 * constructor.
 */
using System;
using System.Resources;
using System.Runtime.InteropServices;

namespace braraVio.CRM.Protocol.Automation
{
    public sealed class ComAutomationProxyFactory : IClassFactory
    {
        private readonly ComAutomationServer _server;

        public ComAutomationProxyFactory(ComAutomationServer server)
        {
            _server = server;
        }

        #region Methods

        /// <summary>
        /// Aggregation is refused, and only the class id, IDispatch and IUnknown are accepted; any
        /// other id fails with E_NOINTERFACE. Failures are thrown rather than returned, and COM
        /// interop turns them into the HRESULT the caller sees, so 0 (S_OK) comes back only on
        /// success.
        /// </summary>
        public int CreateInstance(IntPtr pUnkOuter, ref Guid riid, out IntPtr ppvObject)
        {
            ppvObject = IntPtr.Zero;

            if(pUnkOuter != IntPtr.Zero)
            {
                Marshal.ThrowExceptionForHR(CLASS_E_NOAGGREGATION);
            }

            if(riid == new Guid(ComAutomationProxy.ClassId) ||
                riid == new Guid("00020400-0000-0000-C000-000000000046") /*IID_IDispatch*/||
                riid == new Guid("00000000-0000-0000-C000-000000000046"))
            {
                ppvObject =
                    Marshal.GetComInterfaceForObject(new ComAutomationProxy(), typeof(IComAutomationProxy));
            }
            else
            {
                Marshal.ThrowExceptionForHR(E_NOINTERFACE);
            }

            return 0;
        }

        /// <summary>
        /// Each lock adds to the server's count and each unlock subtracts from it.
        /// </summary>
        public int LockServer(bool fLock)
        {
            if(fLock)
            {
                _server.Increment();
            }
            else
            {
                _server.Decrement();
            }

            return 0;
        }

        #endregion

        #region Constants

        public const int CLASS_E_NOAGGREGATION = unchecked((int) 0x80040110);
        public const int E_NOINTERFACE = unchecked((int) 0x80004002);

        #endregion
    }
}
