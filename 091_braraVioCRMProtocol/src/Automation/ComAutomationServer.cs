using System;
using System.Runtime.InteropServices;

namespace braraVio.CRM.Protocol.Automation
{
    /// <summary>
    /// Serves ComAutomationProxy out of process: registers its class factory with COM (LocalServer32)
    /// and counts the clients' locks on the server.
    /// </summary>
    public sealed class ComAutomationServer
    {
        [Flags]
        internal enum CLSCTX : uint
        {
            LOCAL_SERVER = 0x4,
        }

        [Flags]
        internal enum REGCLS : uint
        {
            MULTIPLEUSE = 1,
            SUSPENDED = 4,
        }

        public const string IID_IClassFactory = "00000001-0000-0000-C000-000000000046";

        private readonly object _mutex = new object();
        private uint _classToken;
        private int _refCounter;

        /// <summary>
        /// One class object serves every client (each CreateInstance makes a proxy of its own); it
        /// is registered suspended and resumed once registered, as a local server does.
        /// </summary>
        public void Register()
        {
            Guid classId = new Guid(ComAutomationProxy.ClassId);
            var hresult = NativeMethods.CoRegisterClassObject(ref classId, new ComAutomationProxyFactory(this), CLSCTX.LOCAL_SERVER, REGCLS.MULTIPLEUSE | REGCLS.SUSPENDED, out _classToken);
            if (hresult != 0)
            {
                throw new ApplicationException("CoRegisterClassObject failed w/err 0x" + hresult.ToString("X"));
            }

            hresult = NativeMethods.CoResumeClassObjects();
            if (hresult != 0)
            {
                Unregister();
                throw new ApplicationException("CoResumeClassObjects failed w/err 0x" + hresult.ToString("X"));
            }
        }

        public void Unregister()
        {
            if (_classToken != 0)
            {
                NativeMethods.CoRevokeClassObject(_classToken);
                _classToken = 0;
            }
        }

        public void Increment()
        {
            lock (_mutex)
            {
                _refCounter++;
            }
        }

        /// <summary>
        /// The server is not ended when the count reaches zero: the application shuts down when the
        /// last CRM client process exits (ComAutomationProxy's close handler).
        /// </summary>
        public void Decrement()
        {
            lock (_mutex)
            {
                _refCounter--;
            }
        }

        private static class NativeMethods
        {
            [DllImport("ole32.dll")]
            public static extern int CoRegisterClassObject(ref Guid rclsid, [MarshalAs(UnmanagedType.Interface)] IClassFactory pUnk, CLSCTX dwClsContext, REGCLS flags, out uint lpdwRegister);

            [DllImport("ole32.dll")]
            public static extern uint CoRevokeClassObject(uint dwRegister);

            [DllImport("ole32.dll")]
            public static extern int CoResumeClassObjects();
        }
    }
}
