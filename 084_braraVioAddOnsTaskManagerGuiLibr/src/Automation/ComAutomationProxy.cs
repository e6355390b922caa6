/*
 * Hosts the task manager GUI as an out-of-process COM automation server. ComAutomationServer
 * registers a ComAutomationProxyFactory with COM, and each successful CreateInstance call gives
 * the client a new ComAutomationProxy. The first command that needs the main window builds it on
 * the WPF application dispatcher; once it is ready, later commands go straight to it. Commands
 * that arrive before the window is ready record what to do, and handlers on the window's
 * InitializationCompleted event carry it out. The _initializing, _initialized and pending-task
 * flags decide whether a call runs now, is queued or is dropped. Initialize must supply the data
 * application before any window is built, and setting OrgDataPid starts a thread that shuts the
 * application down when that process exits.
 */
using log4net;
using Microsoft.Win32;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows;
using System.Windows.Threading;
using Application = System.Windows.Application;

namespace braraVio.AddOns.TaskManager.Gui.Library.Automation
{
  /// <summary>
  /// Interface for orgTaskManager
  /// </summary>
  [Guid("0b2259af-70df-4e26-a2d5-a22d7c232324")]
  [ComVisible(true)]
  public interface IComAutomationProxy
  {
    void Initialize(Interop.Data.Application data);

    #region Task manager available commands

    void ShowForm();

    void ShowUserSettingsForm();

    void CreateTask();

    /// <summary>
    /// Returns a status string instead of throwing when the request cannot be carried out at once.
    /// </summary>
    string CreateAndSaveTask(string subject,
                             User responsible,
                             Permission responsibleGroup,
                             bool linkToRecord,
                             Table table,
                             string id);

    string CreateOneNoteTask(string subject,
                             string responsible,
                             string responsibleGroup,
                             string oneNotePageId,
                             string taskType,
                             string linkDescription);

    #endregion Task manager available commands

    #region Task manager methods

    void Close();

    bool IsInitialized();

    int OrgDataPid { get; set; }

    #endregion Task manager methods
  }

  /// <summary>
  /// Implementation of IComAutomationProxy interface
  /// </summary>
  [ComVisible(true)]
  [Guid(_classId)]
  [ProgId(_progId)]
  [ClassInterface(ClassInterfaceType.None)]
  [ComSourceInterfaces(typeof(IComAutomationProxyEvents))]
  public sealed class ComAutomationProxy : IComAutomationProxy,
                                           IComAutomationProxyEvents
  {
    #region Private fields

    #region Constant fields

    //These IDs are used to configure the acceptable values for the ProgId registry key.
    public const string _progId = "braraVio.AddOns.TaskManager.Gui.FormInterop.TaskMangerApplication";

    //These IDs are used to register the object itself under the CLSID registry key.
    public const string _classId = "c507e6e1-6301-4157-8699-109c6a99b845";
    /// <summary>
    /// _interfaceId holds the same value as the Guid attribute on IComAutomationProxy.
    /// </summary>
    public const string _interfaceId = "0b2259af-70df-4e26-a2d5-a22d7c232324";
    public const string _eventsId = "40be10fc-7956-4e67-94bb-8484e22ee593";

    #endregion Constant fields

    /// <summary>
    /// Reset before each dispatched call and Set inside it, so WaitOne returns only after the
    /// window work on the dispatcher thread has run.
    /// </summary>
    private readonly ManualResetEvent _event = new ManualResetEvent(initialState:false);
    private MainWindow                _window;
    private Interop.Data.Application  _data;
    /// <summary>
    /// True from InitializeMainWindow until InitializationCompleted or the window's Closing event;
    /// while set, no further InitializeMainWindow call is started.
    /// </summary>
    private bool                      _initializing;
    /// <summary>
    /// Set only by _window_InitializationCompleted; once true, commands act on _window directly.
    /// </summary>
    private bool                      _initialized;
    /// <summary>
    /// Set when a CreateAndSaveTask request is queued and cleared by its handler after the save;
    /// while set, new requests return an empty string.
    /// </summary>
    private bool                      _taskCreatingAndSaving;
    /// <summary>
    /// Same role as _taskCreatingAndSaving, for queued note-page task requests.
    /// </summary>
    private bool                      _creatingOneNoteTask;
    /// <summary>
    /// The application dispatcher that owns _window, captured by InitializeMainWindow or
    /// ShowUserSettingsForm; every window call is marshalled through it.
    /// </summary>
    private Dispatcher                _currentDispatcher;
    /// <summary>
    /// Arguments held for the handler that runs the queued request once initialization completes.
    /// </summary>
    private CreateAndSaveTaskArgs     _createAndSaveTaskArgs;
    private CreateAndSaveTaskArgs     _createOneNoteTaskArgs;
    /// <summary>
    /// Stays 0 until the first nonzero assignment through OrgDataPid.
    /// </summary>
    private int                       _orgDataPid;
    /// <summary>
    /// Watcher thread started by OrgDataCrashHandler; Shutdown aborts it before closing the
    /// application.
    /// </summary>
    private Thread                    _doomThread;

    #endregion Private fields

    #region COM Registration Hooks & Native methods

    /// <summary>
    /// Registers the COM component.
    /// </summary>
    /// <param name="t">The component type</param>
    [ComRegisterFunction]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static void Register(Type t)
    {
      // Called during registration to rewrite the CLSID entry so COM starts this assembly as a
      // separate server process.
      NativeMethods.RegasmRegisterLocalServer(t);
    }

    /// <summary>
    /// Unregisters the COM component.
    /// </summary>
    /// <param name="t">The component type</param>
    [ComUnregisterFunction]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static void Unregister(Type t)
    {
      NativeMethods.RegasmUnregisterLocalServer(t);
    }

    /// <summary>
    /// Registry helpers for the COM server registration.
    /// </summary>
    private static class NativeMethods
    {
      /// <summary>
      /// Registers the specified type as a COM server that must be invoked out-of-process.
      /// </summary>
      /// <param name="t">Type being registered</param>
      public static void RegasmRegisterLocalServer(System.Type t)
      {
        if (t == null)
        {
          throw new ArgumentException("The CLR type must be specified.");
        }

        // The B format wraps the GUID in braces to match CLSID key names; the key is opened
        // writable and must already exist, since OpenSubKey returns null otherwise.
        using (RegistryKey root = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey($"CLSID\\{t.GUID:B}", true))
        {
          // Removing InprocServer32 leaves LocalServer32 as the only server entry, so clients get
          // a separate process instead of loading the assembly; DeleteSubKeyTree(string) throws if
          // the subkey is absent.
          root.DeleteSubKeyTree("InprocServer32");

          using (RegistryKey key = root.CreateSubKey("LocalServer32"))
          {
            // The empty name sets the key's default value, which COM reads as the server path,
            // here the location of this assembly.
            key.SetValue("", Assembly.GetExecutingAssembly().Location, RegistryValueKind.String);
          }
        }
      }

      /// <summary>
      /// Unregisters the specified type as a COM server from the local machine.
      /// </summary>
      /// <param name="t">Type being unregistered</param>
      public static void RegasmUnregisterLocalServer(System.Type t)
      {
        if (t == null)
        {
          throw new ArgumentException("The CLR type must be specified.");
        }

        // Deletes the whole CLSID key together with LocalServer32 and any other subkeys.
        Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree($"CLSID\\{t.GUID:B}");
      }
    }

    #endregion COM Registration Hooks & Native methods

    #region Public COM Interface methods

    #region Task manager available commands

    /// <summary>
    /// Once initialized, shows and activates the existing window and blocks until that is done;
    /// before that, it starts initialization with ShowWindow. A call made while initialization is
    /// running does nothing.
    /// </summary>
    public void ShowForm()
    {
      if (_initialized)
      {
        _event.Reset();

        _currentDispatcher.Invoke(() =>
        {
          _window.Show();
        _window.Activate();
        _event.Set();   // Signal the event so that we can synchronize with a waiting thread.
        });

        // Wait for the event before returning
        _event.WaitOne();
      }
      else
      {
        if (!_initializing)
        {
          InitializeMainWindow(InitializeActionEnum.ShowWindow);
        }
      }
    }

    /// <summary>
    /// Needs only _data from Initialize, not the main window, and falls back to the current
    /// application dispatcher when no window has been built yet; each call opens a new settings
    /// window.
    /// </summary>
    public void ShowUserSettingsForm()
    {
      if (_currentDispatcher == null)
      {
        _currentDispatcher = Application.Current.Dispatcher;
      }

      if (_data != null)
      {
        _event.Reset();

        _currentDispatcher.Invoke(() =>
        {
          TaskManagerSettings settings = new TaskManagerSettings(_data.Database);
          settings.Show();
          settings.Activate();
          _event.Set();   // Signal the event so that we can synchronize with a waiting thread.
        });
      
        // Wait for the event before returning
        _event.WaitOne();
      }
      else
      {
        throw new InvalidOperationException("TaskManagerApplication was not initialized.");
      }
    }

    /// <summary>
    /// Shows and restores the window, then starts a new task with a link from its record link
    /// service; before initialization the creation is deferred to
    /// _window_InitializationCompleted_CreateTask.
    /// </summary>
    public void CreateTask()
    {
      if (_initialized)
      {
        _currentDispatcher.Invoke(() =>
        {
          _window.Show();

          if (_window.WindowState == WindowState.Minimized)
          {
            _window.WindowState = WindowState.Normal;
          }

          // Checked again on the dispatcher thread; when false, the new task waits for
          // InitializationCompleted.
          if (_initialized)
          {
            _window.CreateNewTask(_window.RecordLinkService.Create());
          }
          else
          {
            _window.InitializationCompleted += _window_InitializationCompleted_CreateTask;
          }

       });
    } else
    {
        if (!_initialized && !_initializing)
        {
          InitializeMainWindow(InitializeActionEnum.CreateTask);
        }
      }
    }

    /// <summary>
    /// Three outcomes: the window's own result when ready, a "will be created" message when this
    /// call starts initialization, and an empty string otherwise. For example, subject "Call back"
    /// before any window exists returns "Task 'Call back' will be created.", and a second call
    /// while that is pending returns "".
    /// </summary>
    public string CreateAndSaveTask(string       subject, 
                                    User         responsibleDbUser, 
                                    Permission   responsibleDbGroup, 
                                    bool         linkToRecord, 
                                    Table        table,
                                    string       id)
    {
      CreateAndSaveTaskArgs args = new CreateAndSaveTaskArgs(subject,
                                                         responsibleDbUser,
                                                         responsibleDbGroup,
                                                         linkToRecord,
                                                         table,
                                                         id);

     // _createAndSaveTaskArgs is only replaced when this call queues the task, so a second call
     // made before InitializationCompleted fires keeps the arguments the pending handler will use.
     if (_initialized && !_taskCreatingAndSaving)
      {
       // Invoke runs the save on the dispatcher thread and hands the window's string back to the
       // COM caller.
       return _currentDispatcher.Invoke(() =>
        {
          return _window.CreateAndSaveTask(args);
        });
      }
      else
      {
        if (!_initialized && !_initializing && !_taskCreatingAndSaving)
        {
          _createAndSaveTaskArgs = args;
          InitializeMainWindow(InitializeActionEnum.CreateAndSaveTask);
          return $"Task '{_createAndSaveTaskArgs.Subject}' will be created.";
        } 
      }

      return string.Empty;
    }

    /// <summary>
    /// Follows the same run, queue or drop pattern as CreateAndSaveTask, but with string
    /// identifiers and its own pending flag and arguments.
    /// </summary>
    public string CreateOneNoteTask(string subject, 
                                    string responsible,
                                    string responsibleGroup, 
                                    string oneNotePageId, 
                                    string taskType, 
                                    string linkDescription)
    {
      CreateAndSaveTaskArgs args = new CreateAndSaveTaskArgs(subject,
                                                         responsible,
                                                         responsibleGroup,
                                                         oneNotePageId,
                                                         taskType, 
                                                         linkDescription);

      if (_initialized && !_creatingOneNoteTask)
      {
        return _currentDispatcher.Invoke(() =>
        {
          return _window.CreateOneNoteTask(args);
       });
     }
      else
      {
        if (!_initialized && !_initializing && !_creatingOneNoteTask)
        {
          _createOneNoteTaskArgs = args;
          InitializeMainWindow(InitializeActionEnum.CreateOneNoteTask);
          return $"Task '{_createOneNoteTaskArgs.Subject}' will be created.";
        }
      }

      // Reached while initialization or a queued note-page task is pending; the request is then
      // not carried out.
      return string.Empty;
    }


    #endregion Task manager available commands

    #region Task manager methods

    /// <summary>
    /// Shuts down the WPF application directly, without aborting the watcher thread as Shutdown()
    /// does.
    /// </summary>
    public void Close()
    {
      Application.Current.Shutdown();
    }

    /// <summary>
    /// Checks, if the task manager is initialized
    /// </summary>
    /// <returns>true: is initialized / false: is not initialized</returns>
    public bool IsInitialized()
    {
      // Reports true as soon as initialization has started, so a polling client sees true before
      // the window has finished its setup.
      return _initialized || _initializing;
    }

    #endregion Task manager methods

    #endregion Public COM Interface methods

    #region Event calling of callee

    /// <summary>
    /// Runs the queued request with the arguments stored when initialization began, then clears the
    /// flag so later requests are accepted again.
    /// </summary>
    private void _window_InitializationCompleted_CreateOneNoteTask(object sender, EventArgs e)
    {
      _currentDispatcher.Invoke(() =>
      {
        _window.CreateOneNoteTask(_createOneNoteTaskArgs);
        _creatingOneNoteTask = false;
      });
    }

    /// <summary>
    /// Saves the queued task on the dispatcher thread, then clears _taskCreatingAndSaving; until
    /// then, new CreateAndSaveTask calls return an empty string.
    /// </summary>
    private void _window_InitializationCompleted_CreateAndSaveTask(object sender, EventArgs e)
    {
      _currentDispatcher.Invoke(() =>
      {
        _window.CreateAndSaveTask(_createAndSaveTaskArgs);
        _taskCreatingAndSaving = false;
      });
    }

    /// <summary>
    /// Deferred part of CreateTask: shows the window and starts the new linked task once the window
    /// reports it is ready.
    /// </summary>
    private void _window_InitializationCompleted_CreateTask(object sender, EventArgs e)
    {
      _currentDispatcher.Invoke(() =>
      {
        _window.Show();
        _window.CreateNewTask(_window.RecordLinkService.Create());
      });
    }

    private void _window_InitializationCompleted_ShowWindow(object sender, EventArgs e)
    {
      _currentDispatcher.Invoke(() =>
      {
        _window.Show();
      });
    }

    /// <summary>
    /// Subscribed before any action handler, so _initialized is already true when those handlers
    /// run; handlers run in subscription order.
    /// </summary>
    private void _window_InitializationCompleted(object sender, EventArgs e)
    {
      _initialized = true;
      _initializing = false;
    }

    /// <summary>
    /// The window asks for the whole application to close; this goes through Shutdown so the
    /// watcher thread is stopped first.
    /// </summary>
    private void _window_CloseRequested(object sender, EventArgs e)
    {
      Shutdown();
    }

    /// <summary>
    /// A window that closes before its initialization completed (e.g. after a failed licence
    /// check) lets the next call build a new one.
    /// </summary>
    private void _window_Closing(object sender, CancelEventArgs e)
    {
      _initializing = false;
    }

    #endregion Event calling of callee

    #region Private methods

    /// <summary>
    /// The flags are set on the calling thread before the new thread starts, so a second COM call
    /// arriving at once sees _initializing and does not build another window.
    /// </summary>
    private void InitializeMainWindow(InitializeActionEnum initializeAction)
    {
      _currentDispatcher = Application.Current.Dispatcher;
      _initializing = true;

      if (initializeAction == InitializeActionEnum.CreateAndSaveTask)
      {
        _taskCreatingAndSaving = true;
      }
      else if (initializeAction == InitializeActionEnum.CreateOneNoteTask)
      {
        _creatingOneNoteTask = true;
      }

      // The window is built on the dispatcher captured above, not on this new thread; _initializing
      // stays set until InitializationCompleted sets _initialized, or the window closes before.
      var staThread = new Thread(() =>
      {
        // Invoke blocks this short-lived thread until the window is constructed and wired on the
        // dispatcher thread; the thread then ends.
        _currentDispatcher.Invoke(() =>
        {
          _window = new MainWindow(_data.Database, _data);
          // Subscribed first so that _initialized is set before the action handler added below
          // runs.
          _window.InitializationCompleted += _window_InitializationCompleted;
          _window.CloseRequested += _window_CloseRequested;
          _window.Closing += _window_Closing;

          switch (initializeAction)
          {
            default:
              break;

            case InitializeActionEnum.ShowWindow:
              // Unlike the other actions, ShowWindow shows the window at once without waiting for
              // InitializationCompleted.
              _window.Show();
              _window.Activate();
              break;

            case InitializeActionEnum.CreateTask:
              _window.InitializationCompleted += _window_InitializationCompleted_CreateTask;
              break;

            case InitializeActionEnum.CreateAndSaveTask:
              _window.InitializationCompleted += _window_InitializationCompleted_CreateAndSaveTask;
              break;

            case InitializeActionEnum.CreateOneNoteTask:
              _window.InitializationCompleted += _window_InitializationCompleted_CreateOneNoteTask;
              break;
          }
        });
      });

      // The apartment state can only be set before Start.
      staThread.SetApartmentState(ApartmentState.STA);
      staThread.Start();
    }

    private void CheckInitialized()
    {
      if (!_initialized)
      {
        throw new InvalidOperationException("TaskManagerApplication was not initialized.");
      }
    }

    /// <summary>
    /// Stops the watcher thread before shutting down; any exception from Abort is swallowed so the
    /// application shutdown below still runs.
    /// </summary>
    private void Shutdown()
    {
      if (_doomThread != null)
      {
        try
        {
          _doomThread.Abort();
        }
        catch (Exception)
        {
          // ignore
        }
      }

      _currentDispatcher.Invoke(new Action(() =>
      {
        Application.Current.Shutdown();
      }));
    }

    /// <summary>
    /// Registered in Initialize as the data application's command handler. Each command runs on the
    /// application dispatcher, and commands that need the window are ignored until initialization
    /// has completed.
    /// </summary>
    private void OnOrgApplicationCommand(OrgDataCommandEnum command, out bool @continue)
    {
      Application.Current.Dispatcher.Invoke(() =>
      {
        switch (command)
        {
          case OrgDataCommandEnum.Close:
            Shutdown();
            break;

          case OrgDataCommandEnum.ShowApp:
            if (_initialized)
            {
              // Restores a minimized or maximized window to normal before showing it.
              _window.WindowState = System.Windows.WindowState.Normal;
              _window.Show();
            }
            break;

          case OrgDataCommandEnum.CreateAppointment:
            if (_initialized)
            {
              _window.CreateGpdTaskFromOutlook();
            }
            break;

         case OrgDataCommandEnum.EditAppointment:
            if (_initialized)
            {
              _window.UpdateGpdTaskFromOutlook();
            }
            break;

          default:
            break;
        }
      });

      // Always reported as true, whatever the command was.
      @continue = true;
    }

    /// <summary>
    /// Shuts down this application when the data application process exits.
    /// </summary>
    /// <param name="pid"></param>
    private void OrgDataCrashHandler(int pid)
    {
      // The thread blocks in WaitForExit until the data process ends, then shuts the application
      // down on the captured dispatcher.
      _doomThread = new Thread(() =>
      {
        Process orgDataProcess = System.Diagnostics.Process.GetProcessById(pid);
        orgDataProcess.WaitForExit();

        _currentDispatcher.Invoke(new Action(() =>
        {
          Application.Current.Shutdown();
        }));
      });

      _doomThread.Start();
    }

    #endregion Private methods

    /// <summary>
    /// Selects which handler InitializeMainWindow attaches to InitializationCompleted; NoAction
    /// attaches none.
    /// </summary>
    enum InitializeActionEnum
    {
      NoAction,
      ShowWindow,
      CreateTask,
      CreateAndSaveTask,
      CreateOneNoteTask
    }

    #region Interface IComAutomationProxy

    #region Public Methods

    /// <summary>
    /// Must run before any command that builds the window, since InitializeMainWindow reads
    /// _data.Database and ShowUserSettingsForm throws without _data.
    /// </summary>
    public void Initialize(Interop.Data.Application data)
    {
      _data = data;
      _data.add_Command(OnOrgApplicationCommand);
    }

  #endregion Public Methods
    #endregion Interface IComAutomationProxy

    #region Public properties

    public int OrgDataPid
    {
      get
      {
        return _orgDataPid;
      }

      set
      {
        // Takes effect only while the field is still 0: setting 4711 stores it and starts a
        // watcher for that process, and a later 4712 is ignored.
        if (_orgDataPid == 0)
        {
          _orgDataPid = value;
          OrgDataCrashHandler(value);
        }
      }
    }

    #endregion Public properties
  }

  /// <summary>
  /// Manages registration and revocation of the <see cref="ComAutomationProxyFactory"/>
  /// with the local Service Control Manager (SCM).
  /// </summary>
  public sealed class ComAutomationServer
  {
    #region Native methods

    /// <summary>
    /// P/Invoke declarations for class object registration in ole32; the int results are HRESULTs,
    /// where 0 means success.
    /// </summary>
    private static class NativeMethods
    {
      [DllImport("ole32.dll")]
      public static extern int CoRegisterClassObject(
          ref Guid rclsid,
          [MarshalAs(UnmanagedType.Interface)] IClassFactory pUnk,
          Clsctx dwClsContext,
          Regcls flags,
          out uint lpdwRegister);
      
      [DllImport("ole32.dll")]
      public static extern uint CoRevokeClassObject(uint dwRegister);
      
      [DllImport("ole32.dll")]
      public static extern int CoResumeClassObjects();
    }
    #endregion Native methods

    #region Internal flags
    // Note:  this is a reasonable and safe subset of the values defined by the CLSCTX
    //        and REGCLS enumerations.
    [Flags]
    internal enum Clsctx : uint
    {
      /// <summary>
      /// Register passes LocalServer alone, so the class object serves out-of-process activation
      /// only.
      /// </summary>
      InprocServer = 0x1,
      InprocHandler = 0x2,
      LocalServer = 0x4,
      InprocServer16 = 0x8,
      RemoteServer = 0x10,
      InprocHandler16 = 0x20,
      Reserved1 = 0x40,
      Reserved2 = 0x80,
      Reserved3 = 0x100,
      Reserved4 = 0x200,
      NoCodeDownload = 0x400,
      Reserved5 = 0x800,
      NoCustomMarshal = 0x1000,
      EnableCodeDownload = 0x2000,
      NoFailureLog = 0x4000,
      DisableAaa = 0x8000,
      EnableAaa = 0x10000,
      FromDefaultContext = 0x20000,
      Activate32BitServer = 0x40000,
      Activate64BitServer = 0x80000,
    }

    [Flags]
    internal enum Regcls : uint
    {
      /// <summary>
      /// Register uses Suspended so the class object stays inactive until CoResumeClassObjects.
      /// </summary>
      Singleuse = 0,
      Multipleuse = 1,
      MultiSeparate = 2,
      Suspended = 4,
      Surrogate = 8,
    }
    
    #endregion Internal flags

    #region Private fields
    
    private readonly ComAutomationProxyFactory _factory;
    private readonly object _mutex;
    
    /// <summary>
    /// Net count of LockServer calls, changed only under _mutex.
    /// </summary>
    private int _refCounter;
    /// <summary>
    /// Token from CoRegisterClassObject; 0 means nothing was registered, and only a nonzero token
    /// is revoked.
    /// </summary>
    private uint _classToken;

    #endregion Private fields

    #region Public constants

    /// <summary>
    /// IIDs of the standard COM interfaces, used by the IClassFactory declaration and by the
    /// factory's IID checks.
    /// </summary>
    public const string _iidIClassFactory = "00000001-0000-0000-C000-000000000046";
    public const string _iidIUnknown = "00000000-0000-0000-C000-000000000046";
    public const string _iidIDispatch = "00020400-0000-0000-C000-000000000046";

    #endregion Public constants

    #region Construction
    
    public ComAutomationServer()
    {
      _mutex = new object();
      _factory = new ComAutomationProxyFactory(this);
    }

    #endregion Construction

    #region Public methods
    
    /// <summary>
    /// Registers a factory for ComAutomationProxy._classId, then resumes it so clients can activate
    /// it. A nonzero HRESULT is thrown with its code in hex; the value of _classENoaggregation, for
    /// example, would appear as 80040110.
    /// </summary>
    public void Register()
    {
      Guid proxyClassId = new(ComAutomationProxy._classId);

      int result = NativeMethods.CoRegisterClassObject(
          ref proxyClassId,
          new ComAutomationProxyFactory(this),
          Clsctx.LocalServer,
          Regcls.Suspended,
          out _classToken);

      if (result != 0)
      {
        throw new ApplicationException(string.Format(
            "CoRegisterClassObject failed w/err 0x{0:X}", result));
      }

      result = NativeMethods.CoResumeClassObjects();

      // If resuming fails, the registration made above is revoked so no suspended class object is
      // left behind.
      if (result != 0)
      {
        if (_classToken != 0)
        {
          NativeMethods.CoRevokeClassObject(_classToken);
        }

        throw new ApplicationException(string.Format(
            "CoResumeClassObjects failed w/err 0x{0:X}", result));
      }
    }

    public void Unregister()
    {
      if (_classToken != 0)
      {
        NativeMethods.CoRevokeClassObject(_classToken);
      }
    }
    
    public void Increment()
    {
      lock (_mutex) ++_refCounter;
    }
    
    /// <summary>
    /// OnRefCountReachedZero runs only on the step from 1 to 0; an unmatched decrement from 0 gives
    /// -1 and calls nothing.
    /// </summary>
    public void Decrement()
    {
      lock (_mutex)
      {
        if (--_refCounter == 0)
        {
          OnRefCountReachedZero();
        }
      }
    }

    #endregion Public methods

    #region Private methods
    
    private void OnRefCountReachedZero()
    {
      // We could check the reference count and stop the local server if it
      // reaches zero.  However, it's unlikely that anything would exhibit that
      // behavior, especially for a simple COM automation server.
    }
    
    #endregion Private methods
  }
  
  #region ClassFactory
  
  /// <summary>
  /// Implements the IClassFactory interface for generating instances
  /// of the <see cref="ComAutomationProxy"/> class.
  /// </summary>
  public sealed class ComAutomationProxyFactory : IClassFactory
  {
    #region Private fields

    private readonly ComAutomationServer _server;

    #endregion Private fields

    #region Public constants

    public const int _classENoaggregation = unchecked((int)0x80040110);
    public const int _eNointerface = unchecked((int)0x80004002);

    #endregion Public constants

    #region Construction

    public ComAutomationProxyFactory(ComAutomationServer server)
    {
      _server = server;
    }

    #endregion Construction

    #region IClassFactory members

    /// <summary>
    /// Refuses aggregation and accepts three IIDs. Each accepted call creates a new
    /// ComAutomationProxy, so every client has its own flags and window state. ThrowExceptionForHR
    /// throws, so a refused call leaves through the exception and never reaches the S_OK return.
    /// </summary>
    public int CreateInstance(nint pUnkOuter, ref Guid riid, out nint ppvObject)
    {
      ppvObject = System.IntPtr.Zero;

      if (pUnkOuter != System.IntPtr.Zero)
      {
        Marshal.ThrowExceptionForHR(_classENoaggregation);
      }

      // Aggregation is not supported, so only the interfaces that the
      // component directly supports are accepted.
      if (riid == new Guid("c507e6e1-6301-4157-8699-109c6a99b845") ||
          riid == new Guid(ComAutomationServer._iidIDispatch) ||
          riid == new Guid(ComAutomationServer._iidIUnknown))
      {
        // Create the instance of the .NET object
        ppvObject = Marshal.GetComInterfaceForObject(new ComAutomationProxy(), typeof(IComAutomationProxy));
      }
      else
      {
        // No other interfaces are supported
        Marshal.ThrowExceptionForHR(_eNointerface);
      }

      return 0; // S_OK
    }
    
    /// <summary>
    /// Forwards LockServer(true) and LockServer(false) to the server's counter and always returns
    /// 0.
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
    
    #endregion IClassFactory members
  }
  
  #endregion ClassFactory

  #region ClassFactory imports
  
  /// <summary>
  /// PreserveSig keeps each int return as a raw HRESULT instead of turning failures into
  /// exceptions.
  /// </summary>
  [ComImport]
  [ComVisible(false)]
  [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
  [Guid(ComAutomationServer._iidIClassFactory)]
  internal interface IClassFactory
  {
    [PreserveSig]
    int CreateInstance(nint pUnkOuter, ref Guid riid, out nint ppvObject);
    
    [PreserveSig]
    int LockServer(bool fLock);
  }
  
  #endregion ClassFactory imports
}
