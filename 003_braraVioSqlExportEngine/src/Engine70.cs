/*
 * Exposes the SQL export engine to COM clients and forwards each property to one internal
 * ExportEngine created in the constructor, so this class keeps no export settings of its own. The
 * constructor first sets up log4net, unless the repository is already configured. It then
 * subscribes to the engine's message and table-status events and relays them to its own
 * subscribers. Run and RunAsync delegate to the engine, log any exception and rethrow it. Dispose
 * clears the engine reference, after which the instance cannot be used.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using log4net;
using log4net.Config;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Common.Diagnostics;

namespace braraVio.SqlExport.Engine
{
    #region Interfaces

    /// <summary>
    /// COM clients create this class through the ProgId and receive its events through the two
    /// source interfaces named here, while the Guid fixes its class identity.
    /// </summary>
    [ProgId("OrgSqlExportEngine.NET.Engine70")]
    [ComVisible(true)]
    [ComSourceInterfaces(typeof (Engine70_Events_Dual), typeof (Engine70_Events_Disp))]
    [Guid("E3F0E9AA-39B9-4F80-A5B6-C5597334F45A")]
    public class Engine70 : _Engine70, IEngine70, IDisposable
    {
        #region public fields and properties

        #region public properties

        public string ConnectionString
        {
            get { return _engine.ConnectionString; }
            set { _engine.ConnectionString = value; }
        }

        public Database Database
        {
            get { return _engine.SourceOrgDb; }
            set { _engine.SourceOrgDb = value; }
        }

        public string DatabasePath
        {
            get { return _engine.SourceOrgDbPath; }
            set { _engine.SourceOrgDbPath = value; }
        }
        
        /// <summary>
        /// Always returns an empty string; there is no setter and nothing is read from the engine.
        /// </summary>
        public string DatabaseDestPath => "";

        public string DestSqlDatabase
        {
            get { return _engine.TargetSqlDatabase; }
            set { _engine.TargetSqlDatabase = value; }
        }
        
        public string Password
        {
            get { return _engine.Password; }
            set { _engine.Password = value; }
        }

        /// <summary>
        /// Read-only here: the engine sets it to false at the start of each run and to the runner's
        /// result afterwards, so it stays false when a run throws.
        /// </summary>
        public bool Success => _engine.Success;

        public string SourceSqlDatabase
        {
            get { return _engine.SourceSqlDatabase; }
            set { _engine.SourceSqlDatabase = value; }
        }

        public string UserName
        {
            get { return _engine.UserName; }
            set { _engine.UserName = value; }
        }
        
        /// <summary>
        /// Maps to the engine's IsProtocolEnabled flag, which defaults to true.
        /// </summary>
        public bool WriteLogfile
        {
            get { return _engine.IsProtocolEnabled; }
            set { _engine.IsProtocolEnabled = value; }
        }

        /// <summary>
        /// Both directions cast by numeric value, so the public and internal enums must share bit
        /// values. Setting passes through the engine's validation, which throws
        /// InvalidOperationException for values outside 0 to 2047 or for a wrong choice of source
        /// flags.
        /// </summary>
        public ExportOptionsEnum Options
        {
            get
            {
                return (ExportOptionsEnum)_engine.Options;
            }
            set
            {
                _engine.Options = (ExportOptionsInternal) value;
            }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Blocks until the export finishes; the exception is logged and then rethrown with its
        /// stack trace intact, so the caller still sees the failure.
        /// </summary>
        public void Run()
        {
            try
            {
                _engine.Run();
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }
        
        /// <summary>
        /// Same as Run but awaited, so the calling thread is not blocked; failures are logged and
        /// rethrown the same way.
        /// </summary>
        public async Task RunAsync()
        {
            try
            {
                await _engine.RunAsync();
            }
            catch (Exception ex)
            {
                _logger.Error(ex);
                throw;
            }
        }
        
        #endregion

        #endregion
        
        #region private fields and mehtods

        // Flag: Has Dispose already been called?
        private bool _isDisposed;

        // Dispose(bool disposing) executes in two distinct scenarios.
        // If disposing equals true, the method has been called directly
        // or indirectly by a user's code. Managed and unmanaged resources
        // can be disposed.
        // If disposing equals false, the method has been called by the
        // runtime from inside the finalizer and you should not reference
        // other objects. Only unmanaged resources can be disposed.
        private void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!_isDisposed)
            {
                // If disposing equals true, dispose all managed 
                // and unmanaged resources.
                if (disposing)
                {
                    // Dispose managed resources.
                    _engine.Dispose();
                    // Clearing the reference makes later member calls fail, and the finalizer's
                    // null check then skips the engine.
                    _engine = null;
                }

                _isDisposed = true;
            }
        }

        // This code added to correctly implement the dis-posable pattern.
        public void Dispose()
        {
            // Do not change this code. Put cleanup code in Dispose(bool disposing) above.
            Dispose(true);
        }
        #endregion
        
        /// <summary>
        /// Static, so it exists before InitializeLogging reads its repository; InitializeLogging
        /// replaces it after configuring log4net.
        /// </summary>
        private static ILog _logger = typeof(Engine70).Logger();
        
        private ExportEngine _engine;
        public delegate void LogMessageEventHandler(string strMessage);
        private event LogMessageEventHandler _logMessageEvent;
        
        public Engine70()
        {
            InitializeLogging();
            
            _engine = new ExportEngine();
            // These handlers relay engine events to this object's subscribers and stay attached
            // for the engine's lifetime.
            _engine.UserMessage += EngineOnUserMessage;
            _engine.TableExportStatus += EngineOnTableExportStatus;
        }

        /// <summary>
        /// Disposes the engine when Dispose was never called; exceptions are swallowed because one
        /// escaping a finalizer would end the process.
        /// </summary>
        ~Engine70()
        {
            try
            {
                _engine?.Dispose();
                _engine = null;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Delivers only the message text, without sender or severity; it is raised from
        /// EngineOnUserMessage.
        /// </summary>
        public event LogMessageEventHandler LogMessage
        {
            add => _logMessageEvent += value;
            remove => _logMessageEvent -= value;
        }
        private event EventHandler<UserMessageEventArgs> _userMessage;
        /// <summary>
        /// Handlers are attached directly to the engine's event, so they receive the ExportEngine
        /// as sender, not this object.
        /// </summary>
        public event EventHandler<UserMessageEventArgs> UserMessage
        {
            add => _engine.UserMessage += value;
            remove => _engine.UserMessage -= value;
        }
        
        private event EventHandler<TableExportEventArgs> _tableExportStatus;
        /// <summary>
        /// Subscribers are stored here and called from EngineOnTableExportStatus with sender and
        /// arguments passed on unchanged.
        /// </summary>
        public event EventHandler<TableExportEventArgs> TableExportStatus
        {
            add => _tableExportStatus += value;
            remove => _tableExportStatus -= value;
        }

        private void EngineOnTableExportStatus(object sender, TableExportEventArgs args)
        {
            _tableExportStatus?.Invoke(sender, args);
        }

        private void EngineOnUserMessage(object sender, UserMessageEventArgs args)
        {
            // Each engine user message reaches LogMessage subscribers as plain text.
            _logMessageEvent?.Invoke(args.Message);
            _userMessage?.Invoke(sender, args);
        }
        
        private static void InitializeLogging()
        {
            //Log4Net initialisieren unter Verwendung der als XML formulierten Konfiguration
            //aus Datei log4net.config im Verzeichnis der Assembly
            bool hasLoggerBeenConfiguredInProcess = _logger.Logger.Repository.Configured;

            // Any earlier configuration in the process wins, and the log4net.config file is then
            // not read.
            if (hasLoggerBeenConfiguredInProcess)
            {
                return;
            }
            
            string strAssemblyLocation = Assembly.GetExecutingAssembly().Location;
            // The directory is joined with a literal backslash; for an assembly in C:\App this
            // yields C:\App\log4net.config.
            string strConfigPath = Path.GetDirectoryName(strAssemblyLocation) + @"\log4net.config";
            // Without the file nothing is configured and no version line is written.
            if (File.Exists(strConfigPath))
            {
                XmlConfigurator.Configure(new FileInfo(strConfigPath));
            }
            else
            {
                //log4net config file doesn't exist, so we skip configuration doing nothing
                return;
            }

            // The logger is fetched again after configuration. One line is then logged with this
            // assembly's file version and the product version of the assembly holding
            // LoggerExtensions.
            _logger = typeof(Engine70).Logger();
            var exeAssemblyVersion = FileVersionInfo.GetVersionInfo(strAssemblyLocation).FileVersion;
            var loggerAssemblyVersion = FileVersionInfo.GetVersionInfo(typeof(LoggerExtensions).Assembly.Location).ProductVersion;
            _logger.Info($"Application-Version: {exeAssemblyVersion}; (Logger-Version: {loggerAssemblyVersion})");
        }
    }

    #endregion
}
