using Microsoft.Win32;
using braraVio.CRM.Model;
using braraVio.CRM.Protocol.Properties;
using braraVio.CRM.Protocol.Resources.Localization;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows;
using System.Windows.Threading;

namespace braraVio.CRM.Protocol.Automation
{
    [ComVisible(true),
     Guid(ComAutomationProxy.ClassId),
     ProgId(ComAutomationProxy.ProgId),
     ClassInterface(ClassInterfaceType.None),
     ComSourceInterfaces(typeof(IComAutomationProxyEvents))]
    public sealed class ComAutomationProxy : IComAutomationProxy, IComAutomationProxyEvents
    {
        public const string ProgId = "braraVio.CRM.Protocol.Automation";
        public const string ClassId = "3D215160-3194-4FE1-A3C7-6FD83A88C3CB";
        public const string InterfaceId = "97229B7F-8B7E-41C8-8550-A0F3F943DF44";
        public const string EventsId = "E3F655F6-CFC0-4D80-8A4D-78345FAAB500";

        private static class NativeMethods
        {
            public static void RegasmRegisterLocalServer(Type t)
            {
                if(t == null)
                {
                    throw new ArgumentException("The CLR type must be specified.");
                }

                // Opens the class's CLSID key, named by the type's GUID in braced form, for
                // writing.
                using(RegistryKey clsid = Registry.ClassesRoot.OpenSubKey(@"CLSID\" + t.GUID.ToString("B"), true))
                {
                    // Removing the in-process entry and adding LocalServer32 makes COM start this
                    // executable as a separate server process instead of loading the assembly into
                    // the client.
                    clsid.DeleteSubKeyTree("InprocServer32");

                    using(RegistryKey inprocServer32 =
                        clsid.CreateSubKey("LocalServer32"))
                    {
                        // The unnamed default value holds the executable's path, which COM
                        // launches on activation.
                        inprocServer32.SetValue("", Assembly.GetExecutingAssembly().Location, RegistryValueKind.String);


                    }
                }
            }

            public static void RegasmUnregisterLocalServer(Type t)
            {
                if(t == null)
                {
                    throw new ArgumentException("The CLR type must be specified.");
                }

                // Removes the class's whole CLSID key, LocalServer32 included.
                Registry.ClassesRoot.DeleteSubKeyTree(@"CLSID\" + t.GUID.ToString("B"));
            }
        }

        /// <summary>
        /// GUID of the database handed to Initialize; stays Guid.Empty when the database has no
        /// parsable DatabaseGuid property.
        /// </summary>
        private Guid _dbGuid;
        private Interop.Data.Application _data;
        private static Repository _repository;
        /// <summary>
        /// Maps each connected client's process id to the data application it passed in; it is
        /// shared by all instances and by the exit-watching threads.
        /// </summary>
        private static Dictionary<int, Interop.Data.Application> _orgDataDict;
        /// <summary>
        /// Maps a database GUID to a client process id and is used to pick the connected database
        /// that a URL asks for.
        /// </summary>
        private static Dictionary<Guid, int> _dbGuidDict;
        private static Dispatcher _currentDispatcher;
        /// <summary>
        /// Holds the URL waiting for a started database to be initialized; it is null or empty when
        /// nothing is pending.
        /// </summary>
        private static string _url;

        private readonly ManualResetEvent _event = new ManualResetEvent(false);

        private Thread _dataChangeThread;

        /// <summary>
        /// Runs on COM registration and turns the class into an out-of-process local server.
        /// </summary>
        [ComRegisterFunction]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static void Register(Type t)
        {
            NativeMethods.RegasmRegisterLocalServer(t);
        }

        [ComUnregisterFunction]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static void Unregister(Type t)
        {
            NativeMethods.RegasmUnregisterLocalServer(t);
        }

        /// <summary>
        /// Stores the client's data application for the next OrgDataPID set and makes it the
        /// repository's current one; the dictionaries and the dispatcher are created only on the
        /// first call.
        /// </summary>
        public void Initialize(Interop.Data.Application data)
        {
            if (data is null)
            {
                throw new ArgumentNullException(nameof(data));
            }

            _data = data;
            _repository.OrgData = data;

            _dbGuid = Guid.Empty;
            // A missing or unparsable DatabaseGuid leaves _dbGuid as Guid.Empty, which later keeps
            // this database out of _dbGuidDict.
            if (data.Database.Properties.IsItem("DatabaseGuid"))
                Guid.TryParse(data.Database.Properties["DatabaseGuid"].Value.ToString(), out _dbGuid);

            if (_orgDataDict is null)
            {
                _orgDataDict = new Dictionary<int, Interop.Data.Application>();
            }

            if (_dbGuidDict is null)
            {
                _dbGuidDict = new Dictionary<Guid, int>();
            }

            if (_currentDispatcher is null)
            {
                _currentDispatcher = Application.Current.Dispatcher;
            }

            // The file name is kept so a later Navigate can start this database when no client is
            // connected; it is written only when it changed.
            if (Settings.Default.DbPath != data.Database.FileName)
            {
                Settings.Default.DbPath = data.Database.FileName;
                Settings.Default.Save();
            }
        }

        public void Open(string url)
        {
            Navigate(url);
        }

        /// <summary>
        /// Setting registers a client process: a known id only switches the repository to that
        /// process's data, while a new id stores the data from the last Initialize call. The set
        /// does nothing if Initialize never ran.
        /// </summary>
        public int OrgDataPID
        {
            get
            {
                return _repository.OrgDataPID;
            }
            set
            {
                if (_orgDataDict.ContainsKey(value))
                {
                    ChangeDatabase(value);
                }
                else if (_data != null)
                {
                    _orgDataDict.Add(value, _data);
                    // Starts a thread that waits for this process to exit.
                    OrgDataCloseHandler(value);

                    _repository.OrgDataPID = value;

                    // Only the first process seen for a GUID is mapped, and Guid.Empty is never
                    // stored.
                    if (_dbGuid != Guid.Empty && !_dbGuidDict.ContainsKey(_dbGuid))
                        _dbGuidDict.Add(_dbGuid, value);

                    _repository.DatabaseGUID = _dbGuid;

                    // A non-empty _url means Navigate started a database and is waiting; raising
                    // Initialized now runs that navigation.
                    if (!string.IsNullOrEmpty(_url) && Initialized != null)
                        Initialized.Invoke(this, EventArgs.Empty);
                }
            }
        }

        public static void SetRepository(Repository repository)
        {
            _repository = repository;
        }

        public static Repository GetRepository()
        {
            return _repository;
        }

        /// <summary>
        /// With a connected database, the URL's GUID picks the target database and the repository
        /// opens the record. Without one, the database path saved in settings is started and the
        /// URL is kept until that client sets OrgDataPID. With neither, the user is told that no
        /// database is initialized, and any exception is shown in the error window.
        /// </summary>
        public static void Navigate(string url)
        {
            try
            {
                if (_repository.OrgData != null)
                {
                    if (SetGuidDatabase(url))
                    {
                        _repository.NavigateToURL(url);
                    }
                }
                else if (!string.IsNullOrEmpty(Settings.Default.DbPath) && File.Exists(Settings.Default.DbPath))
                {
                    _url = url;
                    System.Diagnostics.Process.Start(Settings.Default.DbPath);
                    Initialized += ComAutomationProxy_Initialized_Navigate;
                }
                else
                {
                    MessageBox.Show(Strings.Info_DatabaseNotInitialized, Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation);
                }
            }
            catch (Exception e)
            {
                ErrorWindow.ShowErrorWindow(e, null);
            }
        }

        private static void ComAutomationProxy_Initialized_Navigate(object sender, EventArgs e)
        {
            // Unsubscribing first keeps the handler from running again on later registrations.
            // _url is cleared only after Navigate has used it, which also stops the setter from
            // raising Initialized again.
            Initialized -= ComAutomationProxy_Initialized_Navigate;
            Navigate(_url);
            _url = string.Empty;
        }

        private static event EventHandler<EventArgs> Initialized;

        /// <summary>
        /// The thread blocks until the client process exits. If other clients remain, its entry is
        /// dropped, and if it was current, the last entry enumerated becomes current through the
        /// OrgDataPID setter. If it was the only client, the application shuts down.
        /// </summary>
        private void OrgDataCloseHandler(int pid)
        {
            _dataChangeThread = new Thread(delegate ()
             {
                 System.Diagnostics.Process p = System.Diagnostics.Process.GetProcessById(pid);
                 p.WaitForExit();

                 // Count is checked before removal, so with two clients, one exiting leaves one
                 // and the application keeps running.
                 if (_orgDataDict.Count > 1)
                 {
                     _orgDataDict.Remove(pid);
                     if (OrgDataPID == pid)
                     {
                         OrgDataPID = _orgDataDict.Last().Key;
                     }

                     // If no GUID maps to this pid, FirstOrDefault yields a default pair whose key
                     // is Guid.Empty; that key is never stored, so nothing is removed.
                     var guidKey = _dbGuidDict.FirstOrDefault(x => x.Value == pid).Key;
                     if (_dbGuidDict.ContainsKey(guidKey))
                     {
                         _dbGuidDict.Remove(guidKey);
                     }
                 }
                 else
                 {
                     // Shutdown is marshalled to the saved UI dispatcher because WPF application
                     // objects belong to that thread, not this worker.
                     _currentDispatcher.Invoke(new Action(() =>
                     {
                         Application.Current.Shutdown();
                     }));
                 }
             });
            _dataChangeThread.Start();
        }

        /// <summary>
        /// Makes the stored data application of a known process the repository's current one;
        /// unknown ids are ignored.
        /// </summary>
        private static void ChangeDatabase(int pid, Guid guid)
        {
            if (_orgDataDict.ContainsKey(pid))
            {
                _repository.OrgData = _orgDataDict[pid];
                _repository.OrgDataPID = pid;
                _repository.DatabaseGUID = guid;
            }
        }

        private static void ChangeDatabase(int pid)
        {
            // Gives Guid.Empty when no GUID was mapped to this process.
            var guid = _dbGuidDict.FirstOrDefault(x => x.Value == pid).Key;
            ChangeDatabase(pid, guid);
        }

        private static bool SetGuidDatabase(string url)
        {
            // URLs under 48 characters get no GUID check and keep the current database.
            if (url.Length < 48) return true;

            var urlGuidTest = url.Substring(11, 8).ToLower();
            // If the text after the prefix starts with "braravio", no GUID is read.
            if (urlGuidTest == "braravio") return true;

            Guid urlGuid;
            Guid.TryParse(url.Substring(11, 36), out urlGuid);

            // An unparsable GUID leaves Guid.Empty, and the current database is kept.
            if (urlGuid == Guid.Empty) return true;

            if (_dbGuidDict.ContainsKey(urlGuid))
            {
                ChangeDatabase(_dbGuidDict[urlGuid], urlGuid);
                return true;
            }

            MessageBox.Show(string.Format(Strings.Info_NoGuidDatabase, Environment.NewLine, Environment.NewLine, urlGuid.ToString()), Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation);
            return false;
        }

    }
}
