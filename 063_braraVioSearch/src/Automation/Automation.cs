/*
 * Out-of-process COM automation server that lets a host start and control the search application.
 * ComAutomationServer registers a ComAutomationProxyFactory for Application's class id, and COM
 * then calls CreateInstance for each client request, which creates a new Application and returns
 * its IComAutomationProxy interface. Run, reached directly or through Show, rejects key-storage
 * databases. Otherwise it either shows the already initialized main window or defers showing it
 * until initialization completes. LockServer calls feed the server's lock counter, which on
 * reaching zero keeps the process running.
 */
using System;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows;
using System.Windows.Threading;
using log4net;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Search.Application;

namespace braraVio.Search.Automation
{
    [ComVisible(true)]
    [Guid("656433BE-14F5-4FD2-9FEC-B75AC90D1863")]
    [ProgId(ProgId)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces(typeof(IComAutomationProxyEvents))]
    public sealed partial class Application : IComAutomationProxy, IComAutomationProxyEvents
    {
        /// <summary>
        /// ClassId must equal the Guid attribute above; both the factory and Register build the
        /// class Guid from it.
        /// </summary>
        public const string ProgId = "braraVio.Search.Application";
        public const string ClassId = "656433BE-14F5-4FD2-9FEC-B75AC90D1863";
        public const string EventsId = "7E157935-05B5-4364-A3F9-EF3C1B797374";
        public const string InterfaceId = "5F5E64C4-FFCE-4348-AD83-F6D8BB1177E3";

        private Dispatcher _dispatcher;
        /// <summary>
        /// _initializing and _initialized let Run tell apart a first call, a call during
        /// initialization and a later call.
        /// </summary>
        private bool _initializing;
        private bool _initialized;
        /// <summary>
        /// ShowMainWindow dereferences this, so it must be assigned before that method runs.
        /// </summary>
        private MainWindow _mainWindow;
        /// <summary>
        /// The event is private, so only this class raises or subscribes to it; Run adds a handler
        /// that shows the window.
        /// </summary>
        private event EventHandler InitializationCompleted;

        public void Show(braraVio.Interop.Data.Application application)
        {
            Run(application);
        }

        public void Close()
        {
            System.Windows.Application.Current.Shutdown();
        }

        public void Run(braraVio.Interop.Data.Application application)
        {
            // Key-storage databases are refused. The message box runs on its own thread so this
            // call returns at once, and the shutdown is marshalled to the WPF dispatcher because
            // Shutdown must run on that thread.
            if (((_Database) application.Database).TableType == OrgDbTableTypesEnum.OrgDbTableTypeKeyStorage)
            {
                new Thread(() =>
                {
                    MessageBox.Show("Keystorage not supportet!", "braraVio Volltextsuche", MessageBoxButton.OK,
                        MessageBoxImage.Warning);
                    System.Windows.Application.Current.Dispatcher.Invoke(() => { System.Windows.Application.Current.Shutdown(); });
                }).Start();

                return;
            }

            if (_initialized == true)
            {
                ShowMainWindow();
                return;
            }
            
            // Subscribed before _initializing is checked, so a second Run during initialization
            // also has the window shown when initialization completes.
            InitializationCompleted += Application_InitializationCompleted;

            if (_initializing == true)
                return;

            InitializeApplication(application, true);
        }

        public void Initialize(braraVio.Interop.Data.Application application)
        {
            InitializeApplication(application, false);
        }

        public bool IsInitialized()
        {
            // Reports true while initialization is still running, so an in-progress start counts
            // as initialized.
            return _initialized || _initializing;
        }

        private void Current_Activated(object sender, EventArgs e)
        {
            // Removes itself first, so the main window is hidden only on the first activation.
            System.Windows.Application.Current.Activated -= Current_Activated;
            System.Windows.Application.Current.MainWindow?.Hide();
        }

        private void ShowMainWindow()
        {
            // A separate thread blocks in Dispatcher.Invoke, which keeps the calling thread free
            // while the window is shown and activated on the UI thread.
            new Thread(() =>
            {
                System.Windows.Application.Current.Dispatcher.Invoke(() =>
                {
                    _mainWindow.Show();
                    _mainWindow.Activate();
                });
            }).Start();
        }

        private void Application_InitializationCompleted(object sender, EventArgs e)
        {
            ShowMainWindow();
            // Unsubscribing after showing makes each subscription one-shot; each Run made during
            // initialization added it once.
            InitializationCompleted -= Application_InitializationCompleted;
        }
    }


    // https://stackoverflow.com/questions/16602198/write-a-net-server-dll-that-exposes-com-automation-object
    // https://docs.microsoft.com/en-us/windows/win32/learnwin32/asynchronous-com-calls--a-better-way-to-use-com-
    public sealed class ComAutomationProxyFactory : IClassFactory
    {
        /// <summary>
        /// The standard HRESULTs named CLASS_E_NOAGGREGATION and E_NOINTERFACE, reported to COM
        /// through the exceptions below.
        /// </summary>
        public const int CLASS_E_NOAGGREGATION = unchecked((int)0x80040110);
        public const int E_NOINTERFACE = unchecked((int)0x80004002);

        private readonly ComAutomationServer _server;

        public ComAutomationProxyFactory(ComAutomationServer server)
        {
            _server = server;
        }

        // https://stackoverflow.com/questions/16602198/write-a-net-server-dll-that-exposes-com-automation-object
        public int CreateInstance(IntPtr pUnkOuter, ref Guid riid, out IntPtr ppvObject)
        {
            ppvObject = IntPtr.Zero;

            // Aggregation is not supported, so any outer unknown is refused.
            if (pUnkOuter != IntPtr.Zero)
            {
                Marshal.ThrowExceptionForHR(CLASS_E_NOAGGREGATION);
            }

            // Accepts the class id itself, IDispatch or IUnknown. Each successful call wraps a
            // fresh Application, so clients never share one.
            if (riid == new Guid(Automation.Application.ClassId)
                || riid == new Guid("00020400-0000-0000-C000-000000000046") // IDispatch
                || riid == new Guid("00000000-0000-0000-C000-000000000046")) // IUnknown
            {
                ppvObject = Marshal.GetComInterfaceForObject(new Automation.Application(), typeof(IComAutomationProxy));
            }
            else
            {
                Marshal.ThrowExceptionForHR(E_NOINTERFACE);
            }

            // Zero is S_OK. Failures leave through Marshal.ThrowExceptionForHR, whose exception
            // COM interop turns back into the HRESULT.
            return 0;
        }

        /// <summary>
        /// Counts client lock requests on the server: true adds one and false removes one.
        /// </summary>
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

    // https://stackoverflow.com/questions/56631804/com-server-not-coregisterclassobject
    public sealed class ComAutomationServer
    {
        // https://docs.microsoft.com/en-us/windows/win32/api/objidl/ne-objidl-tagclsctx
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

        // https://docs.microsoft.com/de-de/windows/win32/api/wtypesbase/ne-wtypesbase-clsctx
        // https://docs.microsoft.com/en-us/windows/win32/api/objbase/ne-objbase-regcls
        [Flags]
        internal enum REGCLS : uint
        {
            SINGLEUSE = 0,   // class object only generates one instance
            MULTIPLEUSE = 1,    // same class object genereates multiple inst.
            MULTI_SEPARATE = 2, // multiple use, but separate control over each
                                // context.

            SUSPENDED = 4,   // register it as suspended, will be activated
                             // later.

            SURROGATE = 8,    // must be used when registering a surrogate process
        }

        public const string IID_IClassFactory = "00000001-0000-0000-C000-000000000046";
        public const string IID_IUnknown = "00000000-0000-0000-C000-000000000046";
        public const string IID_IDispatch = "00020400-0000-0000-C000-000000000046";

        /// <summary>
        /// Guards _refCounter so that concurrent Increment and Decrement calls do not lose updates.
        /// </summary>
        private readonly object _mutex;
        private readonly ComAutomationProxyFactory _factory;
        /// <summary>
        /// Cookie from CoRegisterClassObject; zero means nothing is registered and there is nothing
        /// to revoke.
        /// </summary>
        private uint _classToken;
        private int _refCounter;

        public ComAutomationServer()
        {
            _mutex = new object();
            _factory = new ComAutomationProxyFactory(this);
        }

        public void Register()
        {
            // https://docs.microsoft.com/de-de/windows/win32/api/combaseapi/nf-combaseapi-cocreateinstance?redirectedfrom=MSDN
            Guid classId = new Guid(Automation.Application.ClassId);
            // Registered suspended, so no client can activate the class until CoResumeClassObjects
            // below succeeds.
            var hresult = NativeMethods.CoRegisterClassObject(ref classId, new ComAutomationProxyFactory(this), CLSCTX.LOCAL_SERVER, REGCLS.SUSPENDED, out _classToken);
    
            if (hresult != 0)
            {
                throw new ApplicationException("CoRegisterClassObject failed w/err 0x" + hresult.ToString("X"));
            }

            hresult = NativeMethods.CoResumeClassObjects();
            // If resuming fails, the registration is revoked before throwing, so no registered but
            // inactive class object remains.
            if (hresult != 0)
            {
                if (_classToken != 0)
                {
                    NativeMethods.CoRevokeClassObject(_classToken);
                }

                throw new ApplicationException("CoResumeClassObjects failed w/err 0x" + hresult.ToString("X"));
            }
        }

        public void Unregister()
        {
            // A zero token means no registration was made, so nothing is revoked.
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
                // The zero check sits inside the lock, so exactly one Decrement sees the count
                // reach zero.
                _refCounter--;

                if (_refCounter == 0)
                {
                    OnRefCountReachedZero();
                }
            }
        }

        private void OnRefCountReachedZero()
        {
            // WORKAROUND
            // Dont shut down the server process on refcount = 0
            // because the application shuts itself down when the host exits
        }

        /// <summary>
        /// P/Invoke declarations for the ole32 class registration functions; each returns a code
        /// where zero means success.
        /// </summary>
        private static class NativeMethods
        {
            [DllImport("ole32.dll")]
            public static extern int CoRegisterClassObject(
                ref Guid rclsid,
                [MarshalAs(UnmanagedType.Interface)] IClassFactory pUnk,
                CLSCTX dwClsContext, REGCLS flags, out uint lpdwRegister);

            [DllImport("ole32.dll")]
            public static extern uint CoRevokeClassObject(uint dwRegister);

            [DllImport("ole32.dll")]
            public static extern int CoResumeClassObjects();
        }
    }
}
