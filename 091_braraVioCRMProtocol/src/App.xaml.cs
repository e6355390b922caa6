using braraVio.CRM.Protocol.Automation;
using braraVio.CRM.Protocol.Resources.Localization;
using System;
using System.Diagnostics;
using System.Management;
using System.Runtime.InteropServices;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading;
using System.Windows;

[assembly: Guid("6F1A94F7-FEDF-4829-9E87-1A752D3F948E")]

namespace braraVio.CRM.Protocol
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        #region Objects

        // The COM server that exposes the automation proxy.
        private ComAutomationServer _server;

        /// <summary>
        /// The "Local\\" prefix puts the mutex in the current session's namespace, so processes in
        /// other sessions use a separate mutex.
        /// </summary>
        private const string MutexId = "Local\\" + "6F1A94F7-FEDF-4829-9E87-1A752D3F948E";

        #endregion

        #region Events

        /// <summary>
        /// WPF Application startup. Handles the URL passed on the command line.
        /// </summary>
        /// <param name="e">The event data.</param>
        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);
            // Element 0 is the program path, so the URL is expected as the first argument after
            // it. Without one, the process exits at once.
            var args = Environment.GetCommandLineArgs();
            if (args.Length < 2 || string.IsNullOrEmpty(args[1]))
            {
                Application.Current.Shutdown();
                return;
            }

            var url = args[1];
            var isOrgUrl = url.Contains("braravio://");
            // Only the first process of this user becomes the COM server. Any later process hands
            // the URL over through COM and exits.
            if (!TryCreateComServer())
            {
                if (isOrgUrl)
                {
                    // Activation goes through COM, so the registered automation server handles
                    // Open, not this process. URLs without the scheme are dropped without a
                    // message.
                    var automation = Type.GetTypeFromProgID(ComAutomationProxy.ProgId);
                    dynamic comObject = Activator.CreateInstance(automation);
                    comObject.Open(url);
                }
                Application.Current.Shutdown();
                return;
            }

            if (isOrgUrl)
            {
                ComAutomationProxy.Navigate(url);
            }
        }

        /// <summary>
        /// Check for another user instance
        /// </summary>
        /// <returns>True for another user instance</returns>
        private bool UserHasInstance()
        {
            string processName = "braraVio.CRM.Protocol.exe";
            // The trailing % matches the executable name. The current process matches too and is
            // skipped by its id below.
            ManagementObjectSearcher searcher = new ManagementObjectSearcher(string.Format("Select * from Win32_Process Where Name Like '{0}%'", processName));
            ManagementObjectCollection retObjcol = searcher.Get();
            // Only processes started before this one count, with the lower id first on equal
            // start times, so processes started together don't count each other.
            var current = Process.GetCurrentProcess();
            var currentStart = ManagementDateTimeConverter.ToDateTime(ManagementDateTimeConverter.ToDmtfDateTime(current.StartTime));
            foreach (ManagementObject obj in retObjcol)
            {
                string[] owner = new string[2];
                // GetOwner returns 0 on success and fills owner[0] with the user and owner[1] with
                // the domain. Processes whose owner can't be read are skipped.
                if (Convert.ToInt32(obj.InvokeMethod("GetOwner", owner)) == 0)
                {
                    uint pid = (uint)obj["PROCESSID"];
                    var started = ManagementDateTimeConverter.ToDateTime((string)obj["CreationDate"]);
                    if (pid != current.Id && (started < currentStart || (started == currentStart && pid < current.Id)))
                    {
                        var processOwner = owner[1] + "\\" + owner[0];
                        var currentUser = WindowsIdentity.GetCurrent().Name;
                        if (processOwner == currentUser)
                            return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Try to create com server 
        /// </summary>
        /// <returns>True for new Com server</returns>
        private bool TryCreateComServer()
        {
            bool created = false;
            bool newMutex;
            // Everyone gets full control, so processes of any account can open this named mutex.
            MutexAccessRule allowEveryoneRule = new MutexAccessRule(new SecurityIdentifier(WellKnownSidType.WorldSid, null), MutexRights.FullControl, AccessControlType.Allow);
            MutexSecurity mSec = new MutexSecurity();
            mSec.AddAccessRule(allowEveryoneRule);
            using (Mutex exclusiveAccess = new Mutex(false, MutexId, out newMutex, mSec))
            {
                var acquired = false;
                try
                {
                    // The mutex makes checking for another instance and registering one step
                    // across processes started together. Without it, two processes could both find
                    // no instance and both register. After 3 seconds this process gives up and
                    // acts as a second instance.
                    acquired = exclusiveAccess.WaitOne(/*miliseconds*/3000, exitContext: false);
                    if (!acquired)
                        throw new TimeoutException("Timeout waiting for exclusive access.");

                    try
                    {
                        // Any failure while checking or registering leaves created false, so
                        // OnStartup takes the client path.
                        if (!UserHasInstance())
                        {
                            _server = new ComAutomationServer();
                            _server.Register();

                            ComAutomationProxy.SetRepository(new Repository());
                            created = true;
                        }
                    }
                    catch (Exception)
                    {
                        created = false;
                    }
                }
                catch (TimeoutException)
                {
                    // Could not acquire lock on mutex.
                }
                catch (AbandonedMutexException)
                {
                    // If another process exits without releasing the mutex then it is abandoned. Subsequently to that the
                    // mutex is acquired normaly but an exception is raised to indicate the instance.
                    acquired = true;
                }
                finally
                {
                    // The mutex is released only when owned, including after an abandoned wait,
                    // since ReleaseMutex throws for a mutex this thread does not own. On the
                    // abandoned path the server is not created.
                    if (acquired)
                    {
                        exclusiveAccess.ReleaseMutex();
                    }
                }
            }

            return created;
        }

        /// <summary>
        /// WPF Application exit. Deregister event handlers and perform cleanup.
        /// </summary>
        /// <param name="e">The event data.</param>
        protected override void OnExit(ExitEventArgs e)
        {
            base.OnExit(e);
            // Only the process that created the server unregisters it.
            if (_server != null)
            {
                _server.Unregister();
            }
        }

        #endregion

        /// <summary>
        /// Entry point for the application. The program executes the lines of this method, one after another, 
        /// until the method returns.
        /// </summary>
        [STAThread]
        public static void Main()
        {
            // WPF requires the UI thread to be STA, hence the attribute on Main.
            App app = new App();
            app.Run();
        }
    }
}
