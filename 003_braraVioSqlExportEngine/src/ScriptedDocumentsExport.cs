/*
 * Runs the fast documents export by calling a stored procedure in batches against the database
 * reached through ConnectionString, and reports progress and time estimates through the base
 * class's message and progress events. RunAsync writes the header messages, rejects options that
 * lack the DocumentsIsFastMode flag, and then awaits ExecuteScriptExport. That method resolves a
 * metadata facade from a lazily created Autofac lifetime scope and counts the rows in the
 * documents table. It then calls the procedure repeatedly with a growing offset, each call in its
 * own transaction, until a batch handles fewer documents than were requested. The Database object
 * and the lifetime scope are held here and released by Dispose or DisposeAsync.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Diagnostics;
using System.Reflection;
using System.Threading.Tasks;

using Autofac;

using log4net;

using Microsoft.Data.SqlClient;

using braraVio.Common.ComponentModel;
using braraVio.Common.ComponentModel.Extensions;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Controllers;

using TB.ComponentModel;

using UniversalTypeConverter;

namespace braraVio.SqlExport.Engine
{
    public class ScriptedDocumentsExport : ControllerBase
    {
        private static readonly ILog _logger = typeof(ScriptedDocumentsExport).Logger();

        private Database _database;
        private ILifetimeScope _scope;

        public ScriptedDocumentsExport(MetadataExportOptions metadataOptions) : base(metadataOptions)
        {
        }

        public string ConnectionString { get; set; }
        public int CountInvalidLink { get; set; }
        public int CountInvalidPath { get; set; }
        public int CountNotFound { get; set; }
        public int CountOrphaned { get; set; }
        public int CountProcessed { get; set; }
        public int CountTotal { get; set; }
        public string DatabasePath { get; set; }

        /// <summary>
        /// documents to process per procedure call, defaut for smaller dbs is 100, but increase it for larger databases
        /// </summary>
        public int DocumentsPerCall { get; set; } = 100;

        public static string FileVersion => FileVersionInfo.GetVersionInfo(Assembly.GetAssembly(typeof(ScriptedDocumentsExport)).Location).FileVersion;

        protected override ILog Logger => _logger;

        /// <summary>
        /// Setting a value closes and releases the database held so far before storing the new one.
        /// </summary>
        public Database OrgDatabase
    {
        get => _database;
            set
            {
                if (_database is not null)
        {
                    CloseDatabase();
                }

                _database = value;
            }
        }

        public string Password { get; set; }
        public string UserName { get; set; }
        public Guid UserObjectId { get; set; }

        /// <summary>
        /// Sets the field to null after Close and ReleaseIfComObject, so later calls return at
        /// once.
        /// </summary>
        public void CloseDatabase()
        {
            if (_database is null)
        {
                return;
            }

            _database.Close();
            _database.ReleaseIfComObject();
            _database = null;
        }

        /// <summary>
        /// The override of Dispose(bool) does not call the base, so the base cleanup is called here
        /// explicitly.
        /// </summary>
        public override void Dispose()
    {
            // Resources are only freed by Dispose(true).
            Dispose(disposing: true);
            base.Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected override void Dispose(bool disposing)
    {
            if (disposing)
        {
                if (_database is not null)
        {
                    CloseDatabase();
                    _database = null;
                }

                _scope?.Dispose();
                _scope = null;
            }
        }

        /// <summary>
        /// The async core releases the database and awaits disposal of the scope. Dispose(false)
        /// then does nothing in this class, because its override only acts when disposing is true.
        /// </summary>
        public override async ValueTask DisposeAsync()
    {
            await DisposeAsyncCore();

            await base.DisposeAsync();

            Dispose(disposing: false);
            GC.SuppressFinalize(this);
        }

        private async ValueTask DisposeAsyncCore()
    {
            if (_database is not null)
        {
                CloseDatabase();
                _database = null;
            }

            if (_scope is not null)
        {
                await _scope.DisposeAsync();
            }

            _scope = null;
        }

        private async Task ExecuteScriptExport()
        {
            OnUserMessage(Properties.Resources.Text_ExecFastExport, UserMessageSeverity.Info);
            OnUserMessage(Properties.Resources.Text_BePatientUntilExport, UserMessageSeverity.Info);

            // Autofac matches these typed parameters by type, so the string parameter of the
            // facade's constructor receives ConnectionString and the Guid parameter receives
            // UserObjectId.
            var facade = Scope.Resolve<ISharedMetadataFacade>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));
            try
            {
                DateTime startTime = DateTime.UtcNow;
                bool isCalculated = false;
                try
                {
                    var documentsDone = 0;
                    var count = DocumentsPerCall;

                    // The count query runs in its own transaction, which is committed right away,
                    // before the batch loop opens any others.
                    using (DbCommand countCommand = await facade.BeginTransactionAsyncGetCommand())
        {
                        countCommand.CommandType = CommandType.Text;
                        countCommand.CommandText = "SELECT COUNT(*) FROM [dbo].[__Org_Documents]";

                        var docCount = await countCommand.ExecuteScalarAsync();
                        await facade.CommitTransactionAsync();

                        var documentsTotal = docCount.To<int>();
                        // This first estimate assumes 100 documents per second, with integer
                        // division; 250 documents give 2 seconds. It is not shown, and it is
                        // replaced after the first batch.
                        var timeLeft = TimeSpan.FromSeconds(documentsTotal / 100);

                        OnUserMessage($"{Properties.Resources.Text_DocumentsTotal}: {documentsTotal}", UserMessageSeverity.Info);
                        OnUserMessage($"{Properties.Resources.Text_EstimatedTimeForExport}: wird berechnet", UserMessageSeverity.Info);

                        OnProgressControl(ProgressControlAction.Init, Properties.Resources.Text_Documents);
                        OnNotifyProgress(0, documentsTotal);

                        int countDone;
                        // Each pass starts at offset documentsDone and continues only while the
                        // procedure reports a full batch. With 100 per call and 250 documents, the
                        // calls handle 100, 100 and 50, and the loop stops. With exactly 200, a
                        // third call returns 0 and ends it. A null @countDone also counts as 0.
                        do
                        {
                            using (DbCommand command = await facade.BeginTransactionAsyncGetCommand())
        {
                                command.CommandType = CommandType.StoredProcedure;
                                command.CommandText = "[docsys].[spExportLegacyDocuments]";
                                command.Parameters.Add(new SqlParameter("@currentUser", facade.UserObjectId));
                                command.Parameters.Add(new SqlParameter("@count", count));
                                command.Parameters.Add(new SqlParameter("@offset", documentsDone));
                                command.Parameters.Add(new SqlParameter("@countDone", SqlDbType.Int) { Direction = ParameterDirection.Output });
                                command.Parameters["@offset"].Value = documentsDone;
                                Stopwatch stwatch = new Stopwatch();
                                // Only the first batch is timed, and the estimate is derived from
                                // it.
                                if (!isCalculated) { stwatch.Start(); }
                                await command.ExecuteNonQueryAsync();
                                if (!isCalculated) { stwatch.Stop(); 
                                    isCalculated = true;
                                    // The number of batches uses integer division, multiplied by
                                    // the first batch's duration. For example, 1000 documents at
                                    // 100 per call with a first batch of 2.5 s give 10 × 2.5 = 25
                                    // s. With fewer documents than one batch, the estimate is
                                    // zero.
                                    timeLeft = TimeSpan.FromSeconds((documentsTotal / count) * stwatch.Elapsed.TotalSeconds);
                                    OnUserMessage($"{Properties.Resources.Text_EstimatedTimeForExport}: {timeLeft}", UserMessageSeverity.Info);
                                }
                                countDone = (command.Parameters["@countDone"]?.Value)?.To<int>() ?? 0;
                                documentsDone += countDone;
                                OnNotifyProgress(documentsDone, documentsTotal);

                                await facade.CommitTransactionAsync();
                            }
                        } while (countDone == count);
                    }
                }
                catch (Exception ex)
                {
                    // Only the transaction still open is rolled back. Batches committed earlier
                    // stay in the database.
                    _logger.Error(ex);
                    await facade.RollbackTransactionAsync();
                    throw;
                }
                finally
                {
                    // Runs on success and on failure, so the progress display is always cleared
                    // and the elapsed time reported.
                    OnProgressControl(ProgressControlAction.Clear, "");
                    OnUserMessage($"{Properties.Resources.Text_TimeConsumed}: {DateTime.UtcNow - startTime}", UserMessageSeverity.Info);
                }
            }
            finally
            {
                if (facade is not null)
                {
                    // The facade is disposed whether the export succeeded or threw.
                    await facade.DisposeAsync();
                }
            }
        }

        public async Task RunAsync(IMetadataFacade facade)
        {
            OnUserMessage($"{Properties.Resources.Text_DocumentsExportVersion} {FileVersion}", UserMessageSeverity.Info);
            OnUserMessage($"{Properties.Resources.Text_Start}: {DateTime.Now}", UserMessageSeverity.Info);
            OnUserMessage("", UserMessageSeverity.Info);

            // Only the fast-mode flag is tested. Any other flags in the options are ignored.
            if ((MetadataOptions & MetadataExportOptions.DocumentsIsFastMode) != MetadataExportOptions.DocumentsIsFastMode)
        {
                throw new InvalidOperationException("This exporter supports fast export, only!");
            }

            await ExecuteScriptExport();
        }

        /// <summary>
        /// Created on the first access from the current container scope, and reused until Dispose
        /// or DisposeAsync disposes it.
        /// </summary>
        private ILifetimeScope Scope => _scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();
    }
}
