/*
 * Starts the WPF application by configuring log4net from the application configuration, logging
 * the assembly version and enabling Windows Forms visual styles, then registers a COM automation
 * server that OnExit unregisters. Any startup exception is logged and shown in a message box
 * instead of ending the process.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Windows;
using System.Windows.Automation;
using log4net;
using log4net.Config;
using braraVio.Common.Diagnostics;
using braraVio.Preview.Automation;
using System.Windows.Threading;

namespace braraVio.Preview
{
    public partial class App
    {
        static readonly ILog _logger = typeof(App).Logger();

        /// <summary>
        /// Stays null until startup reaches the COM registration step; OnExit checks it to decide
        /// whether to unregister.
        /// </summary>
        private ComAutomationServer _server = null;

        protected override void OnStartup(StartupEventArgs e)
        {

            try
            {
                XmlConfigurator.Configure();
                _logger.Debug("logging configured");
                LogVersions();
                System.Windows.Forms.Application.EnableVisualStyles();
                System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(false);
                _logger.Debug("Application base start up");
                base.OnStartup(e);

                _logger.Debug("register com-server");
                // The server is stored before Register is called, so if Register throws, OnExit
                // still calls Unregister on it.
                _server = new ComAutomationServer();
                _server.Register();
            }
            catch (Exception ex)
            {
                _logger.Error(ex.ToString());
                MessageBox.Show(ex.ToString());
            }
        }

        protected override void OnExit(ExitEventArgs e)
        {
            _logger.Debug("Application base OnExit");
            base.OnExit(e);
            if (this._server != null)
            {
                _logger.Debug("unregister com-server");
                this._server.Unregister();
                _logger.Debug("com-server unregistered");
            }
            else
            {
                _logger.Debug("com-server was not registered wtf");
            }
            _logger.Debug("app Exit");
        }

        private void LogVersions()
        {
            Assembly a = Assembly.GetExecutingAssembly();
            // ProductVersion comes from the file's version resource, while FullName carries the
            // assembly version, so both appear in the start line.
            FileVersionInfo fi = FileVersionInfo.GetVersionInfo(a.Location);
            _logger.DebugFormat("Starting {0} Version: {1}", a.FullName,fi.ProductVersion);
        }
    }
}
