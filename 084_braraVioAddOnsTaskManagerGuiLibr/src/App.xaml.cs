/*
 * Registers a COM automation server when the application starts and unregisters it when the
 * application exits.
 */
using System.Windows;

using braraVio.AddOns.TaskManager.Gui.Library.Automation;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        private ComAutomationServer _server;

        protected override void OnStartup(StartupEventArgs e)
        {
            base.OnStartup(e);

            _server = new ComAutomationServer();
            _server.Register();
        }

        protected override void OnExit(ExitEventArgs e)
        {
            base.OnExit(e);

            // The null check covers an exit where OnStartup never assigned the server.
            if (_server != null)
            {
                _server.Unregister();
            }
        }
    }
}
