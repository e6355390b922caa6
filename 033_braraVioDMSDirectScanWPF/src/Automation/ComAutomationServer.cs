/*
 * Registers the program's COM class factory with the COM runtime so out-of-process clients can
 * create Application objects, and counts server locks. Register must run before activation
 * requests can succeed. It registers the factory suspended, then resumes class objects, and stores
 * the cookie that Unregister later revokes. Increment and Decrement keep a lock-guarded counter
 * driven by LockServer calls.
 */
using System;
using System.Runtime.InteropServices;

namespace braraVio.DMS_DirectScanWPF.Automation
{
    public sealed class ComAutomationServer
    {
        #region Interop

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
            ACTIVATE_64_BIT_SERVER = 0x80000
        }

        [Flags]
        internal enum REGCLS : uint
        {
            SINGLEUSE = 0,
            MULTIPLEUSE = 1,
            MULTI_SEPARATE = 2,
            SUSPENDED = 4,
            SURROGATE = 8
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
		#endregion //Interop

		#region Constants
        public const string IID_IClassFactory = "00000001-0000-0000-C000-000000000046";
        public const string IID_IUnknown = "00000000-0000-0000-C000-000000000046";
        public const string IID_IDispatch = "00020400-0000-0000-C000-000000000046";
        #endregion //Constants

        #region Data Members
        private readonly ComAutomationProxyFactory _factory;
        private readonly object _mutex;

        private uint _classToken;
        private int _refCounter;
        #endregion //Data Members

        #region C'Tor / D'Tor

        public ComAutomationServer()
        {
            _mutex = new object();
            _factory = new ComAutomationProxyFactory(this);
        }

        #endregion //C'Tor / D'Tor

        #region Methods

        public void Register()
        {
            Guid classId = new Guid(Application.ClassId);
			// Registration uses LOCAL_SERVER (out of process) and SUSPENDED, so no activation
			// reaches the factory until CoResumeClassObjects runs; the cookie goes to _classToken,
			// and any non-zero HRESULT aborts with its hex code.
			int hr = NativeMethods.CoRegisterClassObject(ref classId,new ComAutomationProxyFactory(this),CLSCTX.LOCAL_SERVER, REGCLS.SUSPENDED, out _classToken);
            if (hr != 0)
            {
				throw new ApplicationException("CoRegisterClassObject failed w/err 0x" + hr.ToString("X"));
            }

			hr = NativeMethods.CoResumeClassObjects();
			if (hr != 0)
			{
				// If resuming fails, the factory that is already registered is revoked before the
				// exception is thrown, so no registration stays behind.
				if (_classToken != 0)
				{
					NativeMethods.CoRevokeClassObject(_classToken);
				}

				throw new ApplicationException("CoResumeClassObjects failed w/err 0x" + hr.ToString("X"));
			}
        }

        public void Unregister()
        {
            // A zero token means no successful registration, so nothing is revoked.
            if (_classToken != 0)
            {
                NativeMethods.CoRevokeClassObject(_classToken);
            }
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
				// The hook fires only on the change to exactly zero. For example, two Increment
				// calls followed by two Decrement calls trigger it once, on the second Decrement.
				_refCounter--;
				if (_refCounter == 0)
				{
					OnRefCountReachedZero();
				}
			}
        }

		private void OnRefCountReachedZero()
		{
		}
        #endregion //Methods
    }
}
