using System;
using System.Threading;
using braraVio.Search.Application;

namespace braraVio.Search.Automation
{
    public sealed partial class Application
    {
        /// <summary>
        /// Builds the search window's view model for the CRM client's database on the window's
        /// dispatcher; a thread of its own waits for it, so the COM call returns at once. Run
        /// (show) has attached InitializationCompleted, which shows the window; Initialize keeps
        /// the window hidden.
        /// </summary>
        private void InitializeApplication(braraVio.Interop.Data.Application application, bool show)
        {
            _initializing = true;
            _dispatcher = System.Windows.Application.Current.Dispatcher;

            new Thread(() =>
            {
                _dispatcher.Invoke(() =>
                {
                    _mainWindow = (MainWindow)System.Windows.Application.Current.MainWindow;
                    if (!show)
                    {
                        System.Windows.Application.Current.Activated += Current_Activated;
                    }
                    _mainWindow.SetDataContext(new MainViewModel(application));
                });

                _initialized = true;
                _initializing = false;
                InitializationCompleted?.Invoke(this, EventArgs.Empty);
            }).Start();
        }
    }
}
