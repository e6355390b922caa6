/*
 * Holds the settings of one export and runs it through a single ExportRunner, which is created
 * lazily on the first run and then reused. Callers set connection data, source and target names
 * and options. Options is validated when set and widened by OptionsToRunnerOptions when the runner
 * is built, so the runner gets the extra flag for the chosen source. Runner user messages are
 * re-raised with this object as sender, and table status events with their sender unchanged.
 * Success records the last run's result, and Dispose detaches from and disposes the runner.
 */
using System;
using System.Threading.Tasks;
using log4net;
using braraVio.Common.Interop;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.Data.Contracts.ComponentModel;

namespace braraVio.SqlExport.Engine
{
    internal class ExportEngine : IExportEngine, INotifyUserMessage, IDisposable
    {
        #region public fields and properties

        public bool IsProtocolEnabled { get; set; } = true;

        public event EventHandler<UserMessageEventArgs> UserMessage
        {
            add => _logMessageEvent += value;
            remove => _logMessageEvent -= value;
        }


        private event EventHandler<UserMessageEventArgs> _logMessageEvent;
        
        /// <summary>
        /// Raises the event with this instance as sender; severity defaults to Information.
        /// </summary>
        protected virtual void OnLogMessage(
            string message,
            UserMessageSeverity severity = UserMessageSeverity.Information)
        {
            _logMessageEvent?.Invoke(
                this,
                new UserMessageEventArgs(message, severity));
        }
        
        private event EventHandler<TableExportEventArgs> _tableExportStatus;
        public event EventHandler<TableExportEventArgs> TableExportStatus
        {
            add => _tableExportStatus += value;
            remove => _tableExportStatus -= value;
        }

        public string ConnectionString
        {
            get;
            set;
        }

        public ExportOptionsInternal Options
        {
            get
            {
                return _publicOptions;
            }
            set
            {
                // Only 0 through 2047, the lowest eleven bits, pass; 2048 or any negative value
                // throws before anything is stored.
                if ((int)value < 0 || (int)value >= 2048)
                {
                    throw new InvalidOperationException("Invalid option flags");
                }
                // Called here as a check: an invalid choice of source flags throws and leaves the
                // stored options unchanged, and the widened result is not kept.
                OptionsToRunnerOptions(value);

                _publicOptions = value;
            }
        }

        public string Password { get; set; }

        public Database SourceOrgDb
        {
            get => _publicDatabase;
            // Setting null stores null but leaves SourceOrgDbPath and UserName as they were; a
            // non-null database overwrites both with its file name and current user name.
            set
            {
                _publicDatabase = value;
                if (_publicDatabase == null)
                {
                    return;
                }

                SourceOrgDbPath = _publicDatabase.FileName;
                UserName = _publicDatabase.Users.CurrentUser.Name;
            }
        }

        public string SourceOrgDbPath { get; set; }
        public string SourceSqlDatabase { get; set; }
        public bool Success { get; set; }
        public string TargetSqlDatabase { get; set; }
        public string UserName { get; set; }
        #endregion

        #region public methods
        
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Calls after the first do nothing. Both handlers are removed before the runner is
        /// disposed, so it holds no delegates back to this object.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_isDisposed)
            {
                return;
            }
            
            if (disposing && _exportRunner != null)
            {
                _exportRunner.TableExportStatus -= ExportRunnerOnTableStatus;
                _exportRunner.UserMessage -= ExportRunnerOnUserMessage;
                _exportRunner.Dispose();
                _exportRunner = null;
            }

            _isDisposed = true;
        }

        public ExportOptionsInternal OptionsToRunnerOptions(ExportOptionsInternal newOptions)
        {
            // Only the three source flags are compared, and the masked value must match one case.
            // For example, ExportFromSql alone returns the input plus ExportFromSqlEx, and any
            // masked value matching no case throws.
            switch (newOptions & (ExportOptionsInternal.ExportFromOdb | ExportOptionsInternal.ExportFromSql | ExportOptionsInternal.MakeConsistent))
            {
                case ExportOptionsInternal.ExportFromOdb:
                    return newOptions | ExportOptionsInternal.ExportFromOdbEx;
                case ExportOptionsInternal.ExportFromSql:
                    return newOptions | ExportOptionsInternal.ExportFromSqlEx;
                case ExportOptionsInternal.MakeConsistent:
                    return newOptions | ExportOptionsInternal.MakeConsistentEx;
                case ExportOptionsInternal.StructureOnly:
                    return newOptions;
                default:
                    throw new InvalidOperationException("Specify exactly one of OSE_EXPORT_FROM_ODB, OSE_EXPORT_FROM_SQL, OSE_EXPORT_MAKE_CONSISTENT, or OSE_EXPORT_STRUCTURE_ONLY");
            }
        }

        public async Task RunAsync()
        {
            // Success is reset first, so a failing run leaves it false; the table status handler
            // is attached at run time, not when the runner is created.
            Success = false;
            Runner.TableExportStatus += ExportRunnerOnTableStatus;
            Success = await Runner.TryRunRethrowAsync();
        }

        public void Run()
        {
            Success = false;
            Runner.TableExportStatus += ExportRunnerOnTableStatus;
            // Waits on the same asynchronous call through Result, so a failure reaches the caller
            // wrapped in an AggregateException.
            Success = Runner.TryRunRethrowAsync().Result;
        }

        #endregion

        #region private fields and methods
        
        private ExportRunner _exportRunner;
        private bool _isDisposed;
        private Database _publicDatabase;
        private ExportOptionsInternal _publicOptions;

        /// <summary>
        /// Resource name kept as a public constant; nothing in this class reads it.
        /// </summary>
        public const string SqlFuncsScript = "braraVio.SqlExport.Engine.Resources.SQLFUNCS.txt";

        /// <summary>
        /// Built on first access from the options as widened at that moment, so later Options
        /// changes do not reach an existing runner. Only the user message handler is attached here.
        /// </summary>
        private ExportRunner Runner
        {
            get
            {
                if (_exportRunner != null)
                {
                    return _exportRunner;
                }
                
                _exportRunner = new ExportRunner(
                    this,
                    OptionsToRunnerOptions(Options));
                
                _exportRunner.UserMessage += ExportRunnerOnUserMessage;
                return _exportRunner;
            }
        }

        private void ExportRunnerOnUserMessage(object sender, UserMessageEventArgs args)
        {
            // Re-raises the runner's message with this engine as sender, keeping its text and
            // severity.
            OnLogMessage(args.Message, args.Severity);
        }
        private void ExportRunnerOnTableStatus(object sender, TableExportEventArgs eventArgs)
        {
            _tableExportStatus?.Invoke(sender, eventArgs);
        }

        #endregion
    }
}
