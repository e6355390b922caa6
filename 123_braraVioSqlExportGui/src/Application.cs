/*
 * Exposes the export engine as a COM automation object registered under a fixed GUID and ProgId.
 * It raises its events through the two listed event interfaces. Every property forwards to a
 * single Engine70 instance that the object owns. The constructor makes sure a WPF Application
 * exists, runs the shared App setup and creates the engine. Run then shows the engine's output in
 * a modal OutputWindow.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;
using braraVio.Common.Diagnostics;
using braraVio.SqlExport.Engine;
using braraVio.Interop.DbServer;
using braraVio.SqlExport.Gui.ViewModels;

namespace braraVio.SqlExport.Gui
{
    [ComVisible(true)]
    [Guid(@"BBAB7583-F347-4F29-965C-7565FAAE5DBA")]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    [ComSourceInterfaces(typeof(Engine70_Events_Dual), typeof(Engine70_Events_Disp))]
    [ProgId(@"OrgSqlExport.NET.Application")]
    public sealed class Application : _Engine70
    {
        // Application logger
        private static readonly log4net.ILog _logger = typeof(Application).Logger();
        /// <summary>
        /// Created once in the constructor and shared by every property accessor and by Run.
        /// </summary>
        private readonly Engine70 _exportEngine;

        public Application()
        {
            // If the process has no WPF Application yet, one is created here. OnExplicitShutdown
            // keeps it alive when the output window closes.
            if (System.Windows.Application.Current == null) {
                var app = new System.Windows.Application();
                app.ShutdownMode = ShutdownMode.OnExplicitShutdown;
            }

            App.InitializeApplication();

            _exportEngine = new Engine70();
            // Relays each engine log message to this object's LogMessage subscribers. When no
            // subscriber is attached, the message is dropped.
            _exportEngine.LogMessage += message => { LogMessage?.Invoke(message); };
        }

        public void Run()
        {
            try {
                // Passes true to the view model constructor. Setup then binds the view model to
                // this object's engine instead of to command-line arguments.
                var viewModel = new MainViewModel(true);

                // Bind the engine to the view model and show the output window
                viewModel.Setup(_exportEngine);
                // ShowDialog blocks Run until the window closes. Any exception is logged and is
                // not rethrown to the COM caller.
                new OutputWindow {DataContext = viewModel}.ShowDialog();
            } catch (Exception ex) {
                _logger.Error(ex);
            }
        }

        public event LogMessageDelegate LogMessage;

        public string ConnectionString
        {
            get => _exportEngine.ConnectionString;
            set => _exportEngine.ConnectionString = value;
        }

        public Database Database
        {
            get => _exportEngine.Database;
            set => _exportEngine.Database = value;
        }

        /// <summary>
        /// Reads the engine's DatabasePath, so it returns the same value as the DatabasePath
        /// getter.
        /// </summary>
        public string DatabaseDestPath => _exportEngine.DatabasePath;

        public string DatabasePath
        {
            get => _exportEngine.DatabasePath;
            set => _exportEngine.DatabasePath = value;
        }

        public string DestSqlDatabase
        {
            get => _exportEngine.DestSqlDatabase;
            set => _exportEngine.DestSqlDatabase = value;
        }

        public ExportOptionsEnum Options
        {
            get => _exportEngine.Options;
            set => _exportEngine.Options = value;
        }

        public string Password
        {
            get => _exportEngine.Password;
            set => _exportEngine.Password = value;
        }

        public string SourceSqlDatabase
        {
            get => _exportEngine.SourceSqlDatabase;
            set => _exportEngine.SourceSqlDatabase = value;
        }

        public bool Success => _exportEngine.Success;

        public string UserName
        {
            get => _exportEngine.UserName;
            set => _exportEngine.UserName = value;
        }

        public bool WriteLogfile
        {
            get => _exportEngine.WriteLogfile;
            set => _exportEngine.WriteLogfile = value;
        }
    }
}
