/*
 * Exposes the running process as a COM local server for one class ID. Register hands a proxy
 * factory to COM in a suspended state, then resumes class objects so clients can activate it.
 * Unregister revokes the registration using the token COM returned, and both methods share
 * _classToken, so Register must run before Unregister. Increment and Decrement keep a lock-guarded
 * reference count that calls a hook when it drops to zero. The nested enums and P/Invoke
 * declarations mirror the ole32 flags and functions these calls need.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;
using log4net;

namespace braraVio.Preview.Automation
{
    public sealed class ComAutomationServer
    {
        ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Values match the Windows CLSCTX bits; only LOCAL_SERVER is used here, for out-of-process
        /// activation.
        /// </summary>
        [Flags]
        internal enum CLSCTX : uint
        {
            INPROC_SERVER = 0x1,
            INPROC_HANDLER = 0x2,
            LOCAL_SERVER = 0x4,
            INPROC_SERVER16 = 0x8,
            REMOTE_SERVER = 0x10,
            INPROC_HANDLER16 = 0x20,
            RESERVED1 = 0x40,
            RESERVED2 = 0x80,
            RESERVED3 = 0x100,
            RESERVED4 = 0x200,
            NO_CODE_DOWNLOAD = 0x400,
            RESERVED5 = 0x800,
            NO_CUSTOM_MARSHAL = 0x1000,
            ENABLE_CODE_DOWNLOAD = 0x2000,
            NO_FAILURE_LOG = 0x4000,
            DISABLE_AAA = 0x8000,
            ENABLE_AAA = 0x10000,
            FROM_DEFAULT_CONTEXT = 0x20000,
            ACTIVATE_32_BIT_SERVER = 0x40000,
            ACTIVATE_64_BIT_SERVER = 0x80000,
        }

        [Flags]
        internal enum REGCLS : uint
        {
            /// <summary>
            /// SINGLEUSE is zero, so it means no flag is set; SUSPENDED keeps the registration
            /// inactive until CoResumeClassObjects is called.
            /// </summary>
            SINGLEUSE = 0,
            MULTIPLEUSE = 1, // Multiple use allowed
            MULTI_SEPARATE = 2,
            SUSPENDED = 4,
            SURROGATE = 8
        }

        static class NativeMethods
        {
            [DllImport("ole32.dll")]
            public static extern int CoRegisterClassObject(
              [In] ref Guid rclsid, [MarshalAs(UnmanagedType.Interface)] IClassFactory pUnk,
              CLSCTX dwClsContext, REGCLS flags, out UInt32 lpdwRegister);


            [DllImport("ole32.dll")]
            public static extern UInt32 CoRevokeClassObject(UInt32 dwRegister);

            [DllImport("ole32.dll")]
            public static extern int CoResumeClassObjects();
        }


        private readonly ComAutomationProxyFactory _factory;
        private readonly object _mutex;
        /// <summary>
        /// Registration token written by CoRegisterClassObject; zero means there is nothing to
        /// revoke.
        /// </summary>
        private UInt32 _classToken;
        private int _refCounter;

        public ComAutomationServer()
        {
            _mutex = new object();
            _factory = new ComAutomationProxyFactory(this);
        }

        public const string ClassCLSID = "E387F158-1EED-45D7-9C90-20EF12784DF6";

        public const string EventsId = "A766A418-8227-422F-BCE0-1E2F46CE2F5E";
        /// <summary>
        /// Matches the Guid attribute on IComAutomationProxy; like EventsId, it is only logged
        /// here.
        /// </summary>
        public const string InterfaceId = "CD6077D8-85CC-4574-8E61-62917C18DEA1";
        public const string ProgId = "braraVio.DocumentPreview.Application";
        public const string VersionIndependentProgId = "braraVio.DocumentPreview.Application";

        /// <summary>
        /// Standard COM interface IDs; IID_IClassFactory supplies the Guid of the IClassFactory
        /// import.
        /// </summary>
        public const string IID_IClassFactory = "00000001-0000-0000-C000-000000000046";
        public const string IID_IUnknown = "00000000-0000-0000-C000-000000000046";
        public const string IID_IDispatch = "00020400-0000-0000-C000-000000000046";


        public void Register()
        {
            Guid unreferenced = new Guid(ClassCLSID);
            int result = NativeMethods.CoRegisterClassObject(
              ref unreferenced, new ComAutomationProxyFactory(this), CLSCTX.LOCAL_SERVER, REGCLS.SUSPENDED, out _classToken);

            // Any nonzero HRESULT, including positive success codes, is treated as failure; a
            // negative code prints as its 32-bit hex, e.g. -1 gives 0xFFFFFFFF.
            if (result != 0)
            {
                throw new ApplicationException(
                  "CoRegisterClassObject failed w/err 0x" + result.ToString("X"));
            }

            result = NativeMethods.CoResumeClassObjects();
            if (result != 0)
            {
                // Undo the registration made above so a failed resume leaves no class object
                // registered.
                if (_classToken != 0)
                {
                    NativeMethods.CoRevokeClassObject(_classToken);
                }
                throw new ApplicationException(
                  "CoResumeClassObjects failed w/err 0x" + result.ToString("X"));
            }

			_log.DebugFormat("register ClassId:{0} EventsId:{1} InterfaceId:{2} ProgId:{3}",
                ClassCLSID, EventsId, InterfaceId, ProgId);
		}

		public void Unregister()
        {
            if (_classToken != 0)
            {
                NativeMethods.CoRevokeClassObject(_classToken);
            }

            _log.DebugFormat("unregister ClassId:{0} EventsId:{1} InterfaceId:{2} ProgId:{3}",
                ClassCLSID, EventsId, InterfaceId, ProgId);
		}

        public void Increment()
        {
            lock (_mutex)
            {
                _refCounter++;
            }
		}

        public void Decrement()
        {
            lock (_mutex)
            {
                _refCounter--;
                // Fires only on the exact transition to zero, inside the lock: two Increments then
                // two Decrements call the hook once, and further Decrements go negative without
                // calling it.
                if (_refCounter == 0)
                {
                    OnRefCountReachedZero();
                }
            }
        }

        private void OnRefCountReachedZero()
        {
		}
	}
}
