using System;
using System.Runtime.InteropServices;
using braraVio.Preview.ViewModels;

namespace braraVio.Preview.Automation
{
    /// <summary>
    /// The COM class that the CRM client creates by ProgId and hands its Application to: Run sets
    /// the preview going (the database manager that follows the client, the view model and the
    /// window) and shows the window.
    /// </summary>
    [ComVisible(true),
     Guid(ComAutomationServer.ClassCLSID),
     ProgId(ComAutomationServer.ProgId),
     ClassInterface(ClassInterfaceType.None)]
    public sealed class ComAutomationProxy : IComAutomationProxy
    {
        private DatabaseManager _databaseManager;

        public void Run(Interop.Data.Application application)
        {
            // A later call only shows the window again.
            if (_databaseManager == null)
            {
                Init(application);
            }

            ShowMainWindow();
        }

        public void Init(object application)
        {
            var data = (Interop.Data.Application)application;

            // The window comes first: the database manager restores the user's layout onto the
            // application's main window.
            var window = new MainWindow();
            _databaseManager = new DatabaseManager(data);
            _databaseManager.ShutDownRequested += OnShutDownRequested;
            window.PreviewContext = new PreviewViewModel(data, _databaseManager);
        }

        public void Dispose()
        {
            if (_databaseManager == null)
            {
                return;
            }

            _databaseManager.ShutDownRequested -= OnShutDownRequested;
            ((IDisposable)_databaseManager).Dispose();
            _databaseManager = null;
        }

        private static void ShowMainWindow()
        {
            var window = System.Windows.Application.Current.MainWindow;
            window.Show();
            window.Activate();
        }

        private static void OnShutDownRequested(object sender, EventArgs e)
        {
            // The client quits: the preview ends with it, on the thread that owns the application.
            System.Windows.Application.Current.Dispatcher.Invoke(() => System.Windows.Application.Current.Shutdown());
        }
    }
}
