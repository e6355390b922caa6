/*
 * Drives one export of an OrgDbServer database into a SQL Server database or, with ScriptsOnly,
 * only runs the SQL scripts. TryRunRethrowAsync opens a protocol, runs DoExportAsync and always
 * ends in CleanupExport. DoExportAsync opens the source through the lazily built
 * SourceOrgDbController, connects the lazily built TargetSqlController, prepares the target and
 * passes every table through ExportTablesAsync. Each table goes through four ordered stages:
 * ExportTable1 builds or reuses the SQL table and copies records, ExportTable2 adds indexes and
 * permission triggers, ExportTable3 runs cascading permission updates in topological order, and
 * ExportTable4 creates the Org triggers. Per-table state lives in the TableInformation entries of
 * SourceOrgDbController.TableInfoDictionary, which the stages fill and consume in turn. Warnings
 * and errors that reach OnUserMessageCallback are collected and printed once at the end.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.Core.DesigndataExport;
using braraVio.Core.Interop.Extensions;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Controllers;
using braraVio.SqlExport.Engine.Diagnostics;
using braraVio.SqlExport.Engine.Model;
using Properties = braraVio.SqlExport.Engine.Properties;

namespace braraVio.SqlExport.Engine;

/// <summary>
/// Owns both controllers for one run. Options is a flag set that DoExportAsync extends with flags
/// read from the database.
/// </summary>
public sealed class ExportRunner : ControllerBase
{
    /// <summary>
    /// Holds the text of every warning and error that passes through OnUserMessageCallback,
    /// separated by blank lines; _countWarnings counts them for LogWarnings.
    /// </summary>
    private readonly StringBuilder _warnings = new();
    private int _countWarnings;
    /// <summary>
    /// Keeps this class's own part of Dispose from running twice.
    /// </summary>
    private bool _isDisposed;
    /// <summary>
    /// Null until StartProtocoll runs, and null again after CleanupExport closes it.
    /// </summary>
    private ProtocolWriter? _protocol;
    /// <summary>
    /// Backing fields for the lazily created controllers. CleanupExport and FinishWork test
    /// _targetSqlController directly, so they never create a controller just to close it.
    /// </summary>
    private OrgDbController? _sourceOrgDbController;
    private SqlExportController? _targetSqlController;
    private static readonly log4net.ILog _logger = LoggerExtensions.Logger(typeof(ExportRunner));

    #region event
    /// <summary>
    /// Private backing delegate, so ExportRecords can re-raise a table controller's events to the
    /// same subscribers with that controller as sender.
    /// </summary>
    private event EventHandler<TableExportEventArgs>? _tableExportStatus;

    public event EventHandler<TableExportEventArgs>? TableExportStatus
    {
        add => _tableExportStatus += value;
        remove => _tableExportStatus -= value;
    }

    /// <summary>
    /// Raised before phase 1 with the number of tables about to be visited.
    /// </summary>
    private void OnTableExportInitializing(int expectedTables)
    {
        _tableExportStatus?.Invoke(this, new TableExportEventArgs(action: TableExportEventAction.ExportInitializing, expectedTables));
    }

    /// <summary>
    /// Raised after phase 1 with the number of tables actually processed; skipped import views are
    /// not included.
    /// </summary>
    private void OnTableExportTerminated(int currentTables)
    {
        _tableExportStatus?.Invoke(this, new TableExportEventArgs(action: TableExportEventAction.ExportTerminated, currentTables));
    }

    /// <summary>
    /// Raised per table by the reuse path of CreateOrReuseSqlTable. Rebuilt tables report through
    /// the TableExportController events that ExportRecords forwards.
    /// </summary>
    private void OnTableExportFinishedTable(Guid tableObjectId, bool success)
    {
        _tableExportStatus?.Invoke(this, new TableExportEventArgs(action: TableExportEventAction.ExportFinished, tableObjectId, success));
    }

    /// <summary>
    /// Attached to the source, script, index and table export controllers. Every message is
    /// forwarded, and warnings and errors are also kept for the final summary.
    /// </summary>
    private void OnUserMessageCallback(object? sender, UserMessageEventArgs args)
    {
        // Capture warnings and errors for formatted display at the end of the export run
        if (args.Severity == UserMessageSeverity.Warning ||
            args.Severity == UserMessageSeverity.Error)
        {
            // A blank line goes before every entry but the first, so two warnings A and B read A,
            // blank line, B in the summary.
            if (_countWarnings > 0)
                _warnings.AppendLine();

            _warnings.AppendLine(args.Message);
            ++_countWarnings;
        }
        OnUserMessage(args.Message, args.Severity);
    }
    #endregion

    #region Properties
    public string ConnectionString { get; private set; }
    public string DatabasePath { get; }
    protected override log4net.ILog Logger => _logger;
    public string Password { get; }

    /// <summary>
    /// Created from DatabasePath on first read, unless the constructor already set one around the
    /// engine's open database. Either way OnUserMessageCallback is subscribed once.
    /// </summary>
    public OrgDbController SourceOrgDbController
    {
        get
        {
            if (_sourceOrgDbController != null)
                return _sourceOrgDbController;

            _sourceOrgDbController = new OrgDbController(DatabasePath, Options);
            _sourceOrgDbController.UserMessage += OnUserMessageCallback;
            return _sourceOrgDbController;
        }
        set
        {
            // Skipping the same instance keeps the handler from being subscribed twice. A replaced
            // controller is unsubscribed, so it stops feeding the warning summary.
            if (ReferenceEquals(_sourceOrgDbController, value))
                return;
            if (_sourceOrgDbController != null)
                _sourceOrgDbController.UserMessage -= OnUserMessageCallback;
            _sourceOrgDbController = value;
            _sourceOrgDbController.UserMessage += OnUserMessageCallback;
        }
    }

    public string? TargetSqlDatabaseName { get; private set; }

    /// <summary>
    /// Created on first use for TargetSqlDatabaseName. Its messages go through a lambda rather than
    /// OnUserMessageCallback, so they are shown but not counted in the warning summary.
    /// </summary>
    public SqlExportController TargetSqlController
    {
        get
        {
            if (_targetSqlController != null)
                return _targetSqlController;

            _targetSqlController = new SqlExportController(this, TargetSqlDatabaseName);
            _targetSqlController.UserMessage += (_, args) => { OnUserMessage(args.Message, args.Severity); };
            return _targetSqlController;
        }
    }

    public string? UserName { get; }
    #endregion

    /// <summary>
    /// Copies the engine's settings and opens nothing. When the engine holds an open source
    /// database, a controller around it is set now; otherwise SourceOrgDbController builds one from
    /// DatabasePath on first access.
    /// </summary>
    public ExportRunner(IExportEngine engine, ExportOptionsInternal options) : base(options)
    {
        Options = options;
        if (engine.SourceOrgDb is not null)
        {
            SourceOrgDbController = new OrgDbController(engine.SourceOrgDb, Options);
        }
        DatabasePath = engine.SourceOrgDbPath;
        UserName = engine.UserName;
        Password = engine.Password;
        ConnectionString = engine.ConnectionString;
        TargetSqlDatabaseName = engine.TargetSqlDatabase;
    }

    /// <summary>
    /// Writes the protocol into the parent directory of DatabasePath. A failing Init is only
    /// logged, so the export still runs, and _protocol stays assigned in that case.
    /// </summary>
    private void StartProtocoll()
    {
        _protocol = new ProtocolWriter();
        try
        {
            _protocol.Init(this, Directory.GetParent(DatabasePath));
        }
        catch (Exception ex)
        {
            _logger.Error(ex, "FAILED initializing the protocol file");
        }
    }

    /// <summary>
    /// Single entry point. Returns true on success and false when the run ends with
    /// OperationCanceledException, which CheckMissingImportObjects, GetEmpty and GetDataType throw.
    /// A version mismatch and any other exception are logged and rethrown, the latter after
    /// OnErrorMessage. CleanupExport runs in every case.
    /// </summary>
    public async Task<bool> TryRunRethrowAsync()
    {
        try
        {
            OnUserMessage($"{Properties.Resources.Text_Start}: {DateTime.Now}", UserMessageSeverity.Information);
            StartProtocoll();

            // Exact comparison: only an options value equal to ScriptsOnly alone skips the export,
            // and ScriptsOnly combined with any other flag runs the full export.
            if (Options == ExportOptionsInternal.ScriptsOnly)
            {
                ExecuteSqlScripts();
            }
            else
            {
                await DoExportAsync().ConfigureAwait(false);
            }
            return true;
        }
        catch (VersionMismatchException)
        {
            // Rethrown without OnErrorMessage; DoExportAsync has already shown both version texts
            // before throwing.
            _logger.Fatal("Version Mismatch Exception caught!");
            throw;
        }
        catch (OperationCanceledException ex)
        {
            // Cancellation is reported as an error message but ends the run normally with false.
            _logger.Error(ex);
            OnUserMessage(Properties.Resources.Text_ExportIsBeingCanceled, UserMessageSeverity.Error);

            return false;
        }
        catch (Exception ex)
        {
            // Logs the exception, prints its HRESULT, message and SQL errors, then rethrows the
            // original exception.
            _logger.Error(ex);
            OnErrorMessage(ex);

            throw;
        }
        finally
        {
            // Runs after success and failure alike, so the warning summary, the connection close
            // and the protocol close always happen.
            CleanupExport();
        }
    }

    /// <summary>
    /// Full export sequence, and its order matters. The source is opened before SetConnectionString
    /// reads its connection string, the target schema and table caches are prepared before any
    /// table is exported, and the read transaction spans everything from dropping the SQL database
    /// to the final trigger step. The target connection is closed in the inner finally. After that
    /// come the backup, the new connection string, the full-text update, the SQL scripts and
    /// FinishWork.
    /// </summary>
    private async Task DoExportAsync()
    {
        _logger.Info("Start Export");

        // Initialize counters and collections
        _countWarnings = 0;

        // Start stop watch to be able to measure the import duration.
        Stopwatch stopWatch = new();
        // The elapsed time is printed in the g format, for example 0:01:05.123 for one minute and
        // 5.123 seconds.
        stopWatch.Start();

        OnUserMessage($"{Properties.Resources.Text_Start}: {DateTime.Now}", UserMessageSeverity.Information);

        // Checked before the source is opened. On a mismatch both versions are shown and
        // VersionMismatchException ends the run, which TryRunRethrowAsync rethrows.
        if (!SourceOrgDbController.CheckOrgDbServerVersion())
        {
            string appVersion = OrgDbController.ApplicationVersion;
            string dbvVersion = OrgDbController.ServerVersion;
            OnUserMessage(string.Format(Properties.Resources.Text_OrgDbVersionMismatch, appVersion, dbvVersion) + " " + Properties.Resources.Text_RedoSetup, UserMessageSeverity.Information);
            throw new VersionMismatchException(dbvVersion, appVersion);
        }

        OnUserMessage("", UserMessageSeverity.Information);

        // Disposes the source controller when this block ends, also when an exception leaves it.
        using (SourceOrgDbController)
        {
            SourceOrgDbController.OpenSource(UserName, Password);
            // Runs after OpenSource and before the database's own options are merged in. So only
            // the options passed to the constructor decide whether the database's connection
            // string replaces ConnectionString.
            SetConnectionString();
            // Flags read from the database are OR-ed in; they can add options but never clear one
            // given by the caller.
            Options |= SourceOrgDbController.ParseDbOptions();
            SourceOrgDbController.PrepareIndexes();

            OnUserMessage("Stelle Verbindung zum SQL-Server her.", UserMessageSeverity.Information);

            // True when exporting from the ODB or when not exporting in place. Only an in-place
            // export without ExportFromOdb opens the target without the import connection.
            bool openImportConnection = IsOptionSet(ExportOptionsInternal.ExportFromOdb) ||
                                        IsOptionNotSet(ExportOptionsInternal.ExportInplace);
            try
            {
                TargetSqlController.OpenConnection(ConnectionString, openImportConnection);
                TargetSqlController.CheckSqlServerVersion();
                TargetSqlController.CheckPublication();

                // In place, the start-phase scripts run and the drop and create statements are
                // fetched before DropSqlDb and the table export change the target.
                // ExecuteDropStatements and ExecuteCreateStatements use them later.
                if (IsOptionSet(ExportOptionsInternal.ExportInplace))
                {
                    ExecuteInitialSqlScripts();
                    TargetSqlController.GetDropCreateStatements();
                }

                // With the import connection, the SQL schema becomes TableInfoDictionary, is
                // compared with the source unless IgnoreMissingObjects is set, and gets its table
                // OIDs assigned. Otherwise the dictionary comes from CreateTableCache.
                if (IsOptionSet(ExportOptionsInternal.OpenImportConnection))
                {
                    SourceOrgDbController.TableInfoDictionary = TargetSqlController.LoadImportSchema();

                    if (IsOptionNotSet(ExportOptionsInternal.IgnoreMissingObjects))
                    {
                        CheckMissingImportObjects();
                    }
                    SourceOrgDbController.AssignTableOids();
                }
                else
                {
                    SourceOrgDbController.CreateTableCache();
                }

                // Transaction required for InplaceExport using Strict Locking or Update Strategy
                SourceOrgDbController.OpenReadTransaction();

                TargetSqlController.DropSqlDb();
                TargetSqlController.CreateSqlDb(DatabasePath, SourceOrgDbController.DatabaseServerVersion, SourceOrgDbController.ReplicaId);

                if (IsOptionSet(ExportOptionsInternal.ExportInplace))
                {
                    TargetSqlController.ExecuteDropStatements();
                }

                // Tenant cleanup in the target runs only when a __Org_Tenants table is known in
                // the dictionary. Table and user cleanup always run.
                if (SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_Tenants"))
                {
                    TargetSqlController.DeleteInvalidTablesAndTenants(SourceOrgDbController.GetTableOidList(), SourceOrgDbController.GetTenantOidList());
                }

                TargetSqlController.DeleteInvalidTables(SourceOrgDbController.GetTableOidList());
                TargetSqlController.DeleteInvalidUsers(SourceOrgDbController.GetUserOidList());

                // All per-table work happens here. The following steps touch the document fields,
                // the tenant tables and the triggers, so they come after it.
                await ExportTablesAsync().ConfigureAwait(false);

                TargetSqlController.CheckUpdateDocHeaderFormat();
                // Both document field checks are told whether the FT license is present.
                bool hasFullTextFeature = SourceOrgDbController.Licenses.Contains("FT");
                TargetSqlController.CheckUpdateDocExtensionField(hasFullTextFeature);
                TargetSqlController.CheckUpdateDocTextField(hasFullTextFeature);

                // Drops the linked tenant tables only after ExportTable1 has copied their content
                // into the __Org_Tenants field of each table.
                CheckDeleteTenantsTable();
                TargetSqlController.EnableTriggers();

                if (IsOptionSet(ExportOptionsInternal.ExportInplace))
                {
                    TargetSqlController.ExecuteCreateStatements();

                }
            }
            catch (Exception)
            {
                // Prints an error line and rethrows, so TryRunRethrowAsync still reports the
                // exception itself.
                OnUserMessage("", UserMessageSeverity.Information);
                OnUserMessage(Properties.Resources.Text_ErrorOccuredOnExport, UserMessageSeverity.Error);
                throw;
            }
            finally
            {
                OnUserMessage("",UserMessageSeverity.Information);
                // Closed on success and on failure; CleanupExport closes both once more.
                SourceOrgDbController.CloseReadTransaction();
                TargetSqlController.CloseConnection();
            }

            // Reached only after a successful export, since an exception leaves the using block
            // before these calls.
            SourceOrgDbController.CreateBackup();
            // Points the source at the exported SQL database through an OLE DB connection string
            // built by the target controller, after that controller's connection was closed.
            SourceOrgDbController.SetNewConnectionString(TargetSqlController.GetOleDbConnectionString(null));

            CheckUpdateDocExtensionAndTextFieldContents();
            ExecuteSqlScripts();
            FinishWork();
        }

        if (_protocol != null)
        {
            OnUserMessage($"{Properties.Resources.Text_ProtocolFile}: {_protocol.ProtocolPath}", UserMessageSeverity.Information);
        }
        OnUserMessage($"{Properties.Resources.Text_Finished}: {DateTime.Now}", UserMessageSeverity.Information);

        stopWatch.Stop();
        OnUserMessage($"{Properties.Resources.Text_Duration}: {TimeSpan.FromMilliseconds(stopWatch.ElapsedMilliseconds):g}", UserMessageSeverity.Information);

        _logger.Info("Finish");
    }

    /// <summary>
    /// Passes true for the start-phase set. The script controller is disposed afterwards, and its
    /// warnings join the summary.
    /// </summary>
    private void ExecuteInitialSqlScripts()
    {
        OnUserMessage($"{Environment.NewLine}Die SQL-Skripte für Startphase werden ausgeführt:{Environment.NewLine}", UserMessageSeverity.Information);
        using (ScriptController scriptController = new(this, ConnectionString))
        {
            scriptController.UserMessage += OnUserMessageCallback;
            scriptController.Execute(true);
            OnUserMessage($"{Environment.NewLine}Die SQL-Skripte für Startphase wurden ausgeführt.{Environment.NewLine}", UserMessageSeverity.Information);
        }
    }

    /// <summary>
    /// Passes false for the regular scripts, run after the export or alone for ScriptsOnly. Both
    /// paths use the current ConnectionString.
    /// </summary>
    private void ExecuteSqlScripts()
    {
        OnUserMessage($"{Environment.NewLine}Die SQL-Skripte werden ausgeführt:{Environment.NewLine}", UserMessageSeverity.Information);
        using (ScriptController scriptController = new(this, ConnectionString))
        {
            scriptController.UserMessage += OnUserMessageCallback;
            scriptController.Execute(false);
            OnUserMessage($"{Environment.NewLine}Die SQL-Skripte wurden ausgeführt.{Environment.NewLine}", UserMessageSeverity.Information);
        }
    }

    /// <summary>
    /// Only with UseDbConnectionString does ConnectionString become the source's connection string
    /// without its provider part; otherwise the engine's value stays.
    /// </summary>
    private void SetConnectionString()
    {
        if (IsOptionNotSet(ExportOptionsInternal.UseDbConnectionString))
            return;

        ConnectionString = SourceOrgDbController.ConnectionStringNoProvider;
    }

    /// <summary>
    /// Lists every source table absent from TableInfoDictionary and every field missing in a
    /// present table before failing, so one run shows all differences. Any difference throws
    /// OperationCanceledException, which TryRunRethrowAsync turns into a false result.
    /// </summary>
    private void CheckMissingImportObjects()
    {
        bool differenceFound = false;
        foreach (Table sourceTable in SourceOrgDbController.OrgDatabase.Tables)
        {
            if (!SourceOrgDbController.TableInfoDictionary.ContainsKey(sourceTable.Name))
            {
                OnUserMessage($"Tabelle {sourceTable.Name} existiert nicht in der Quelldatenbank.", UserMessageSeverity.Information);
                differenceFound = true;
            }
            else
            {
                var tableFields = SourceOrgDbController.TableInfoDictionary[sourceTable.Name].FieldsDictionary;
                foreach (Field sourceField in sourceTable.Fields)
                {
                    if (!tableFields.ContainsKey(sourceField.Name))
                    {
                        OnUserMessage($"Feld {sourceTable.Name}->{sourceField.Name} existiert nicht in der Quelldatenbank.", UserMessageSeverity.Information);
                        differenceFound = true;
                    }
                }
            }
        }

        if (differenceFound)
        {
            throw new OperationCanceledException();
        }
    }

    /// <summary>
    /// Runs the table stages in a fixed order: phase 1 for all tables, then ExportTable2 in Tables
    /// order, ExportTable3 in topological order, and ExportTable4 over every dictionary entry. The
    /// sort is taken before phase 1 drops replication fields and indexes. When exporting in place,
    /// import views are skipped in every pass. A table missing from TableInfoDictionary gets a new
    /// entry named after itself, added after its stage runs, so later passes find that same object.
    /// </summary>
    private async Task ExportTablesAsync()
    {
        _logger.Info($"Starting export with options {Options} [{Options:X}]");
        Table[] sortedTables = SourceOrgDbController.TopologicalSortTables();
        ExportTablesPhase1();

        TriggerController triggerController = TargetSqlController.TriggerController;
        foreach (Table sourceTable in SourceOrgDbController.Tables.Cast<Table>())
        {
            TableInformation? tableInformation = SourceOrgDbController.TableInfoDictionary.ContainsKey(sourceTable.Name)
                ? SourceOrgDbController.TableInfoDictionary[sourceTable.Name]
                : new TableInformation(sourceTable.Name, sourceTable.Name);

            if (tableInformation.ImportView && IsOptionSet(ExportOptionsInternal.ExportInplace))
                continue;

            ExportTable2(triggerController, tableInformation, sourceTable);

            if (!SourceOrgDbController.TableInfoDictionary.ContainsKey(tableInformation.Name))
            {
                SourceOrgDbController.TableInfoDictionary.Add(tableInformation.Name, tableInformation);
            }
        }

        foreach (Table sourceTable in sortedTables)
        {
            TableInformation? tableInformation = SourceOrgDbController.TableInfoDictionary.ContainsKey(sourceTable.Name)
                ? SourceOrgDbController.TableInfoDictionary[sourceTable.Name]
                : new TableInformation(sourceTable.Name, sourceTable.Name);

            if (tableInformation.ImportView && IsOptionSet(ExportOptionsInternal.ExportInplace))
                continue;

            // This call may cause PermissionSetBackColor conditions to be imported into carriers source table using CascadingUpdateCommands
            // so it is important to run this method between ExportTable2 and ExportTable4 methods!
            ExportTable3(tableInformation, sourceTable);
        }

        // Iterates the dictionary values, so every entry, not only those of Tables, is passed to
        // ExportTable4.
        foreach (TableInformation? tableInformation in SourceOrgDbController.TableInfoDictionary.Values)
        {
            if (tableInformation.ImportView && IsOptionSet(ExportOptionsInternal.ExportInplace))
                continue;

            ExportTable4(tableInformation);
        }
    }

    /// <summary>
    /// Sequential phase 1. Each table's Oid is copied onto its TableInformation before the view
    /// check. The termination count covers only processed tables: ten tables with two import views
    /// exported in place report 10, then 8.
    /// </summary>
    private void ExportTablesPhase1()
    {
        _logger.Debug("Starting table export phase 1");
        OnTableExportInitializing(SourceOrgDbController.Tables.Count);
        int currentTables = 0;
        foreach (Table targetTable in SourceOrgDbController.Tables.Cast<Table>())
        {
            string name = targetTable.Name;
            TableInformation? tableInformation = SourceOrgDbController.TableInfoDictionary.ContainsKey(name)
                ? SourceOrgDbController.TableInfoDictionary[name]
                : new TableInformation(name, name);
            tableInformation.Oid = targetTable.Oid;

            if (tableInformation.ImportView && IsOptionSet(ExportOptionsInternal.ExportInplace))
            {
                _logger.Info("Die Sicht " + SqlControllerBase.B(tableInformation.SourceTableName) +
                             " wird von der Übernahme der Strukturänderungen ausgeschlossen.");
                continue;
            }
            ExportTable1(tableInformation, targetTable);

            if (!SourceOrgDbController.TableInfoDictionary.ContainsKey(tableInformation.Name))
            {
                SourceOrgDbController.TableInfoDictionary.Add(tableInformation.Name, tableInformation);
            }
            currentTables++;
        }
        OnTableExportTerminated(currentTables);
    }

    /// <summary>
    /// Concurrent form of phase 1; it runs ExportTable1 for each table in its own thread-pool task
    /// and waits for all of them. Unlike ExportTablesPhase1, it looks each name up directly, so
    /// every table must already be in TableInfoDictionary. It also skips import views without
    /// checking ExportInplace, sets no Oid and reports the full table count.
    /// </summary>
    private async Task ExportTablesPhase1Async()
    {
        OnTableExportInitializing(SourceOrgDbController.Tables.Count);
        await Task.WhenAll(SourceOrgDbController.Tables.Cast<Table>().Select(targetTable => Task.Run(() =>
        {
            string name = targetTable.Name;
            TableInformation tableInformation = SourceOrgDbController.TableInfoDictionary[name];
            if (tableInformation.ImportView)
            {
                OnUserMessage("Die Sicht " + SqlControllerBase.B(tableInformation.SourceTableName) + " wird von der Übernahme der Strukturänderungen ausgeschlossen.", UserMessageSeverity.Information);
                return;
            }
            ExportTable1(tableInformation, targetTable);
        })).ToArray()).ConfigureAwait(false);
        OnTableExportTerminated(SourceOrgDbController.Tables.Count);
    }

    /// <summary>
    /// Phase 1 for one table. It drops the table's constraints and Org triggers in SQL, strips
    /// replication fields and indexes from the Org table, then builds or reuses the SQL table and
    /// copies records. Exceptions are logged here and rethrown, which stops the whole export.
    /// </summary>
    private void ExportTable1(TableInformation tableInfo, Table targetTable)
    {
        try
        {
            TargetSqlController.DropConstraints(tableInfo);
            TargetSqlController.DropOrgTriggers(tableInfo);
            RemoveOrgReplicationFields(tableInfo, targetTable);
            RemoveOrgReplicationIndexes(tableInfo, targetTable);

            // Records then come from the SQL table with the same name.
            if (IsOptionSet(ExportOptionsInternal.RecordsFromSql))
            {
                tableInfo.SourceTableName = tableInfo.Name;
            }

            SynchronizeTenantRecordsAndCreateOrReuseSqlTable(TargetSqlController, tableInfo, targetTable);

            CreateSqlSaveCheckConstraints(TargetSqlController, tableInfo, targetTable);

            ImportFromLinkedTableToTableFieldTenantsStorage(TargetSqlController, tableInfo);

            // With tenants stored in the table field, the mask of all tenants in use is cookie 0's
            // bit OR-ed with each tenant's bit. For cookies 1 and 2 that is 1|2|4 = 7, and
            // newTenants is the first tenant's bit, here 2.
            if (IsTenantTable())
            {
                int tenantMask = GetTenantMask(0);
                tenantMask = SourceOrgDbController.Tenants.Cast<Tenant>().Aggregate(tenantMask, (current, tenant) => current | GetTenantMask(tenant.SqlCookie));
                int newTenants = GetTenantMask(SourceOrgDbController.Tenants[0].SqlCookie);
                TargetSqlController.RemoveDroppedTenantsForTableFieldTenantsStorage(tableInfo, tenantMask, newTenants);
            }

            TargetSqlController.RemoveDeletedRecordsFromUserMarks(tableInfo);
        }
        catch (Exception ex)
        {
            _logger.Error(ex);
            throw;
        }
    }

    /// <summary>
    /// Stage 2, run for every table after phase 1 has finished. Trigger and redundant update
    /// commands are built first, because FillRedundantFields executes the update commands that
    /// CreateRecordPermissionRedundantTriggerCommands collects. The source table is dropped and
    /// foreign triggers are recreated before the redundant fields are filled, and the SQL indexes
    /// are created after the fill. Without NestedReadPermissionTriggers the cascading permission
    /// triggers are created here; otherwise ExportTable3 creates them.
    /// </summary>
    private void ExportTable2(TriggerController triggerController, TableInformation tableInfo, Table table)
    {
        triggerController.CreateIndexTriggerCommands(tableInfo, table);
        CreateRecordPermissionRedundantTriggerCommands(tableInfo, table, PermissionTypes.User);
        CreateRecordPermissionRedundantTriggerCommands(tableInfo, table, PermissionTypes.Permission);
        triggerController.CreateRecordPermissionNewRecordTriggerCommandsAndCascadingUpdateCommand(SourceOrgDbController, tableInfo, table, PermissionTypes.User);
        triggerController.CreateRecordPermissionNewRecordTriggerCommandsAndCascadingUpdateCommand(SourceOrgDbController, tableInfo, table, PermissionTypes.Permission);
        triggerController.CreateRedundantTriggers(tableInfo, table);
        IndexController indexController = TargetSqlController.CreateIndexController(tableInfo);
        indexController.UserMessage += OnUserMessageCallback;
        indexController.CreateSpecialIndexes();
        DropSourceTable(tableInfo);
        CreateSourceTableTriggers(tableInfo);
        FillRedundantFields(tableInfo);
        indexController.CreateSqlIndexes();
        if (IsOptionNotSet(ExportOptionsInternal.NestedReadPermissionTriggers))
        {
            triggerController.CreateRecordPermissionCascadingTriggers(SourceOrgDbController, tableInfo, table, PermissionTypes.User);
            triggerController.CreateRecordPermissionCascadingTriggers(SourceOrgDbController, tableInfo, table, PermissionTypes.Permission);
        }
    }

    /// <summary>
    /// Runs the table's cascading update commands, if any were built, and with
    /// NestedReadPermissionTriggers creates the cascading permission triggers. ExportTablesAsync
    /// calls it in topological order.
    /// </summary>
    private void ExportTable3(TableInformation tableInfo, Table targetTable)
    {
        if (!string.IsNullOrEmpty(tableInfo.CascadingUpdateCommands))
        {
            _logger.Info($"Fülle Felder für Datensatz-Leseberechtigung aus übergeordneten Tabellen für Tabelle {tableInfo.DisplayName}");
            TargetSqlController.ExecuteCommand(tableInfo.CascadingUpdateCommands, OrgSqlExecuteOptionsEnum.Normal);
        }

        if (IsOptionSet(ExportOptionsInternal.NestedReadPermissionTriggers))
        {
            TargetSqlController.TriggerController.CreateRecordPermissionCascadingTriggers(SourceOrgDbController, tableInfo, targetTable, PermissionTypes.User);
            TargetSqlController.TriggerController.CreateRecordPermissionCascadingTriggers(SourceOrgDbController, tableInfo, targetTable, PermissionTypes.Permission);
        }
    }

    /// <summary>
    /// Last stage: Org triggers are created only after all tables have passed stages 1 to 3.
    /// </summary>
    private void ExportTable4(TableInformation tableInfo)
    {
        CreateOrgTriggers(tableInfo);
    }

    /// <summary>
    /// Drop removes the field from the collection, so the index only advances on kept fields. For
    /// A, _OrgReplication_X, B the loop keeps A, drops X at position 1 and then finds B at position
    /// 1. The prefix test ignores case.
    /// </summary>
    private void RemoveOrgReplicationFields(TableInformation tableInfo, Table targetTable)
    {
        OnUserMessage("Beim Export auszulassende Felder werden aus der Zieldatenbank entfernt.", UserMessageSeverity.Information);
        int index = 0;
        while (index < targetTable.Fields.Count)
        {
            Field targetField = targetTable.Fields[index];
            if (targetField.Name.StartsWith("_OrgReplication_", StringComparison.OrdinalIgnoreCase))
            {
                OnUserMessage($"Entferne {tableInfo.Name}->{targetField.Name}", UserMessageSeverity.Information);
                targetField.Drop();
            }
            else
                ++index;
        }
    }

    /// <summary>
    /// Same removal loop as for fields, applied to indexes.
    /// </summary>
    private void RemoveOrgReplicationIndexes(TableInformation tableInfo, Table targetTable)
    {
        OnUserMessage("Beim Export auszulassende Indizes werden aus der Zieldatenbank entfernt.", UserMessageSeverity.Information);
        int index = 0;
        while (index < targetTable.Indexes.Count)
        {
            Index targetIndex = targetTable.Indexes[index];
            if (targetIndex.Name.StartsWith("_OrgReplication_", StringComparison.OrdinalIgnoreCase))
            {
                OnUserMessage($"Entferne {tableInfo.Name}->{targetIndex.Name}", UserMessageSeverity.Information);
                targetIndex.Drop();
            }
            else
                ++index;
        }
    }

    /// <summary>
    /// Records how one field reaches its target in the given pass. A plain rename is enough only
    /// outside replication, when the source field exists with exactly targetType and the expression
    /// is just the bracketed source name. Otherwise a new column with targetType and its default
    /// constraint is added, its value is recorded from CoalesceToDefault of expression and default,
    /// and the source column is dropped. TrimEnd removes the trailing space when no default
    /// constraint is formatted.
    /// </summary>
    private void AddTransformationRule(TableInformation tableInfo, TableInformation.TransformationCycleEnum pass, string sourceName, string targetName, string targetType, string defaultTargetValue, string expression)
    {
        if (!TargetSqlController.IsReplication && tableInfo.FieldsDictionary.ContainsKey(sourceName) && tableInfo.FieldsDictionary[sourceName] == targetType && expression == SqlControllerBase.B(sourceName))
        {
            tableInfo.GetRenameFieldsDictionary(pass).Add(sourceName, targetName);
        }
        else
        {
            targetType += (" " + SqlExportControllerBase.FormatDefaultConstraint(tableInfo.Name, targetName, defaultTargetValue)).TrimEnd();
            tableInfo.AddFieldTypesDictionary(pass).Add(targetName, targetType);
            tableInfo.AddFieldDefaultsDictionary(pass).Add(targetName, SqlControllerBase.CoalesceToDefault(expression, defaultTargetValue));
            tableInfo.GetDropFieldsDictionary(pass).Add(sourceName, null);
        }
    }

    /// <summary>
    /// Adds one field to the table plan. With isImport it also goes into the comma-prefixed
    /// SourceFieldNames and DestFieldNames lists that CreateOrReuseSqlTable later trims. A reused
    /// table gets transformation rules instead of a column definition. The handled source column is
    /// removed from FieldsDictionary, so only unmatched columns remain there.
    /// </summary>
    private void AppendImportField(TableInformation tableInfo, Table targetTable, string sourceName, string targetName, string targetTypeBase, string targetDefaultValue, string targetNotNull, string targetCreateOption, bool isImport)
    {
        // Normale Felder für die Tabellenerzeugung
        string targetType = (targetTypeBase + " " + targetNotNull).TrimEnd();
        // For base int, NOT NULL and IDENTITY PRIMARY KEY, targetType is "int NOT NULL" and
        // targetType2 is "int NOT NULL IDENTITY PRIMARY KEY"; empty parts leave no trailing space.
        string targetType2 = (targetType + " " + targetCreateOption).TrimEnd();
        string defaultConstraint = SqlExportControllerBase.FormatDefaultConstraint(tableInfo.Name, targetName, targetDefaultValue);

        string sourceField = string.Empty;
        bool resetIndex = false;
        if (tableInfo.FieldsDictionary.ContainsKey(sourceName))
        {
            // The stored type's first word is the SQL type to convert from, for example
            // nvarchar(40) out of "nvarchar(40) NOT NULL". FormatConvertExpression may set
            // resetIndex, which triggers the index check below.
            string[] sourceArray = tableInfo.FieldsDictionary[sourceName].Split(' ');
            string sourceType = sourceArray[0];
            sourceField = SqlExportControllerBase.FormatConvertExpression(SqlControllerBase.B(sourceName), sourceType,
                targetTypeBase, ref resetIndex);
            if (isImport)
            {
                tableInfo.SourceFieldNames = tableInfo.SourceFieldNames + ", " + sourceField;
                tableInfo.DestFieldNames = tableInfo.DestFieldNames + ", " + SqlControllerBase.B(targetName);
            }
        }
        else
        {
            // Without a source column, a non-empty default literal is copied as the source value.
            // With neither, the field stays out of the copy lists.
            if (targetDefaultValue.Length > 0)
            {
                if (isImport)
                {
                    tableInfo.SourceFieldNames = tableInfo.SourceFieldNames + ", " + targetDefaultValue;
                    tableInfo.DestFieldNames = tableInfo.DestFieldNames + ", " + SqlControllerBase.B(targetName);
                }
            }
        }

        bool isPreexistent = false;
        // Only a reused table with an existing source column is transformed in place; everything
        // else becomes a column of the first-cycle create definition.
        if (tableInfo.ReuseTable && tableInfo.FieldsDictionary.ContainsKey(sourceName))
        {
            // Same name and identical full type, so nothing has to change.
            if (sourceName == targetName && tableInfo.FieldsDictionary[sourceName] == targetType)
            {
                isPreexistent = true;
            }
            else if (tableInfo.FieldsDictionary.ContainsKey(targetName))
            {
                // Zielfeld existiert bereits, dann braucht es zwei Transformationen
                // 1. In ein Temporärfeld mit dem Transformationsausdruck übernehmen
                //    Ziel: Neuer Feldtyp, ohne Defaults
                // 2. Das Temporärfeld in das gewünschte Feld übernehmen
                string tempFieldName = SqlExportController.GetTempFieldName();

                AddTransformationRule(tableInfo, TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST, sourceName, tempFieldName, targetTypeBase, "", sourceField);
                AddTransformationRule(tableInfo, TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_TWO, tempFieldName, targetName, targetType2, targetDefaultValue,
                    SqlControllerBase.B(tempFieldName));
            }
            else
            {
                // The target name is free, so a single pass converts or renames directly.
                AddTransformationRule(tableInfo, TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST, sourceName, targetName, targetType2, targetDefaultValue,
                    sourceField);
            }

            // Prüfen, ob der Index neu erzeugt werden muss
            if (resetIndex && !tableInfo.ForceRebuildIndexes)
            {
                // A changed type forces an index rebuild when the target field is not an Org field
                // or when any of the table's indexes uses it. The scan stops at the first hit and
                // is skipped once a rebuild is already forced.
                if (!targetTable.Fields.IsItem(targetName))
                    tableInfo.ForceRebuildIndexes = true;
                else
                {
                    Field targetField = targetTable.Fields[targetName];
                    foreach (Index index in targetTable.Indexes)
                    {
                        if (index.ParserRequest[targetField])
                        {
                            tableInfo.ForceRebuildIndexes = true;
                            break;
                        }
                    }
                }
            }
            // Marks the column as handled; whatever stays in FieldsDictionary is dropped in cycle
            // two by CreateOrReuseSqlTable.
            tableInfo.FieldsDictionary.Remove(sourceName);
        }
        else
        {
            tableInfo
                .AddFieldTypesDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST)
                .Add(targetName, targetType2 + (" " + defaultConstraint).TrimEnd());
        }
        // An unchanged existing column keeps its data but still receives the requested default
        // constraint.
        if (isPreexistent && targetDefaultValue.Length > 0)
        {
            tableInfo.ExistingFieldDefaultsDictionary.Add(targetName, defaultConstraint);
        }
    }

    /// <summary>
    /// Adds the read-list column for one master table and permission type, named from the
    /// permission base plus the master table name. It is added only when the master table defines
    /// such a permission request, and it gets no default.
    /// </summary>
    private void AppendRecordPermissionField(TableInformation tableInfo, Table targetTable, Table masterTable, PermissionTypes permissionType)
    {
        if (ExportControllerBase.GetTableRecordPermPrq(masterTable, permissionType) == null)
            return;

        string fieldName = ExportControllerBase.GetRecordPermFieldBase(permissionType) + masterTable.Name;

        AppendImportField(tableInfo, targetTable, fieldName, fieldName, Definitions.READLIST_FIELD_TYPE, "", "", "", true);
    }

    /// <summary>
    /// The result depends only on LinkedTableTenantsStorage: true when tenants are kept in the
    /// __Org_Tenants table field rather than in the linked tables.
    /// </summary>
    private bool IsTenantTable(Table table = null!)
        => IsOptionNotSet(ExportOptionsInternal.LinkedTableTenantsStorage);

    /// <summary>
    /// Sorts the table's indexes. A one-field index on a non-string field, or on a string with a
    /// fixed length, is a field type index. The first such index per field is remembered in
    /// OneFieldIndexesDictionary, which later makes that field NOT NULL with an empty default.
    /// Every other index, such as one over several fields or over an unlimited string, goes to
    /// RedundantFieldIndexesDictionary with its computed field name; field type indexes go to
    /// IndexesInformation.
    /// </summary>
    private void CollectIndexInformation(TableInformation tableInfo, Table table)
    {
        foreach (Index targetIndex in table.Indexes)
        {
            bool isFieldTypeIndex = false;
            ParserRequest request = targetIndex.ParserRequest;

            if (request.OneField)
            {
                var fields = (Field[])request.UsedFields;
                if (fields[0].Type != OrgDbFieldTypesEnum.orgDbFieldTypeString || GetFieldStringLength(fields[0]) != 0)
                {
                    isFieldTypeIndex = true;

                    if (!tableInfo.OneFieldIndexesDictionary.ContainsKey(fields[0].Name))
                    {
                        tableInfo.OneFieldIndexesDictionary.Add(fields[0].Name, new IndexInformation
                        {
                            FieldName = "",
                            IsAutoCount = targetIndex.AutoCount,
                            IsUnique = targetIndex.Unique,
                            Name = targetIndex.Name,
                            KeyValueType = (int)targetIndex.KeyValType,
                            SqlExpression = targetIndex.SqlExpression
                        });
                    }
                }
            }

            if (!isFieldTypeIndex)
            {
                tableInfo.RedundantFieldIndexesDictionary.Add(targetIndex.Name, new IndexInformation
                {
                    FieldName = OrgDbController.GetIndexFieldName(targetIndex),
                    IsAutoCount = targetIndex.AutoCount,
                    IsUnique = targetIndex.Unique,
                    Name = targetIndex.Name,
                    KeyValueType = (int)targetIndex.KeyValType
                });
            }
            else
            {
                var request2 = targetIndex.ParserRequest;
                Field[] fields = (Field[])request2.UsedFields;
                string firstField = fields[0].Name;
                if (fields[0].Type == OrgDbFieldTypesEnum.orgDbFieldTypeString && fields[0].StringLength == 0)
                {
                    firstField = $"SUBSTRING({firstField}, 1, {GetIndexStringLength(targetIndex)})";
                }
                tableInfo.IndexesInformation.Add(targetIndex.Name, new IndexInformation
                {
                    FieldName = firstField,
                    IsAutoCount = targetIndex.AutoCount,
                    IsUnique = targetIndex.Unique,
                    Name = targetIndex.Name,
                    KeyValueType = (int)targetIndex.KeyValType
                });
            }
        }
    }

    /// <summary>
    /// Builds the column plan for one table, then either transforms a reused SQL table or creates a
    /// new one and exports its records. A table is reused only when exporting in place, when
    /// ForceNoReuse is not set and when the import table exists. The transformation dictionaries of
    /// both cycles are reset first, so no rules remain from earlier work on this TableInformation.
    /// </summary>
    private void CreateOrReuseSqlTable(SqlExportController controller, TableInformation tableInfo, Table targetTable)
    {
        _logger.Debug($"Create or re-use table '{tableInfo.Oid}'");

        _logger.Info($"Sammle Felddefinitionen für Tabelle {tableInfo.DisplayName}.");
        tableInfo.ReuseTable = IsOptionSet(ExportOptionsInternal.ExportInplace) && IsOptionNotSet(ExportOptionsInternal.ForceNoReuse);
        if (!tableInfo.ImportTableExists)
            tableInfo.ReuseTable = false;
        CollectIndexInformation(tableInfo, targetTable);

        tableInfo.AddFieldTypesDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST, new Dictionary<string, string>());
        tableInfo.AddFieldTypesDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_TWO, new Dictionary<string, string>());

        tableInfo.SetAddFieldDefaultsDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST, new Dictionary<string, string>());
        tableInfo.SetAddFieldDefaultsDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_TWO, new Dictionary<string, string>());

        tableInfo.SetDropFieldsDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST, new Dictionary<string, string>());
        tableInfo.SetDropFieldsDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_TWO, new Dictionary<string, string>());

        tableInfo.SetRenameFieldsDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_FIRST, new Dictionary<string, string>());
        tableInfo.SetRenameFieldsDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_TWO, new Dictionary<string, string>());

        tableInfo.SourceFieldNames = "";
        tableInfo.DestFieldNames = "";

        // System columns come first: the record OID with a sequential GUID default, the identity
        // primary key and, with table field tenant storage, the tenant mask with default 2. The
        // OID's non-empty default puts it in the copy lists in every case, so both lists always
        // start with ", ".
        AppendImportField(tableInfo, targetTable, "__Org_RecordOID", "__Org_RecordOID", "uniqueidentifier", "newsequentialid()", "", TargetSqlController.RowGuidCol(), true);
        AppendImportField(tableInfo, targetTable, "__Org_RecordNo", "__Org_RecordNo", "int", "", "NOT NULL", "IDENTITY PRIMARY KEY", true);

        if (IsTenantTable())
            AppendImportField(tableInfo, targetTable, "__Org_Tenants", "__Org_Tenants", "int", "2", "NOT NULL", "", true);

        foreach (Field targetField in targetTable.Fields)
        {
            string targetTypeBase = GetFieldDataType(targetField);
            string targetDefaultValue = "";
            string targetNotNull = "";
            // Fields with a field type index must be NOT NULL and get the empty value of their
            // type as default.
            if (tableInfo.OneFieldIndexesDictionary.ContainsKey(targetField.Name))
            {
                targetDefaultValue = GetEmpty((int)targetField.Type);
                targetNotNull = "NOT NULL";
            }
            // The Org field's SQL name is the source column and its Org name the target column, so
            // renamed fields are carried over.
            AppendImportField(tableInfo, targetTable, targetField.SqlName, targetField.Name, targetTypeBase, targetDefaultValue, targetNotNull, "", true);
        }

        // Strips the leading ", "; the OID column above guarantees it is there.
        tableInfo.SourceFieldNames = tableInfo.SourceFieldNames.Substring(2);
        tableInfo.DestFieldNames = tableInfo.DestFieldNames.Substring(2);

        // Redundant index columns are added to the table definition but not to the copy lists.
        foreach (Index targetIndex in targetTable.Indexes)
        {
            if (!tableInfo.RedundantFieldIndexesDictionary.ContainsKey(targetIndex.Name))
                continue;

            string targetFieldName = OrgDbController.GetIndexFieldName(targetIndex);
            string targetTypeBase = GetIndexDataType(targetIndex);
            AppendImportField(tableInfo, targetTable, targetFieldName, targetFieldName, targetTypeBase, "", "", "", false);
        }

        // With record permissions, each indirect master table adds a user read-list column and a
        // permission read-list column.
        if (SourceOrgDbController.HasRecordPermissionsFeature)
        {
            Table[] indirectMasterTables = null!;
            SourceOrgDbController.GetIndirectMasterTables(targetTable, ref indirectMasterTables);
            foreach (Table targetMasterTable in indirectMasterTables)
            {
                AppendRecordPermissionField(tableInfo, targetTable, targetMasterTable, PermissionTypes.User);
                AppendRecordPermissionField(tableInfo, targetTable, targetMasterTable, PermissionTypes.Permission);
            }
        }

        // On reuse, every column left in FieldsDictionary matched no field and is dropped in cycle
        // two. For uniqueidentifier columns, the __Org_Documents rows whose DocOid appears in that
        // column are deleted first.
        if (tableInfo.ReuseTable)
        {
            foreach (string fieldName in tableInfo.FieldsDictionary.Keys)
            {
                string fieldType = tableInfo.FieldsDictionary[fieldName];
                if (fieldType != "__Org_RecordOID")
                {
                    if (fieldType == "uniqueidentifier")
                    {
                        OnUserMessage($"Lösche die zum Feld {fieldName} in Tabelle {tableInfo.DisplayName} gehörenden Dokumente.", UserMessageSeverity.Information);
                        controller.ExecuteCommand("DELETE " + SqlControllerBase.B("__Org_Documents") + " WHERE " + SqlControllerBase.B("DocOid") + " IN (SELECT " + SqlControllerBase.B(fieldName) + " FROM " + SqlControllerBase.B(tableInfo.Name) + ")", OrgSqlExecuteOptionsEnum.Normal);
                    }
                }
                tableInfo.GetDropFieldsDictionary(TableInformation.TransformationCycleEnum.TRANSFORMATION_CYCLE_TWO).Add(fieldName, null!);
            }

            OnUserMessage($"Tabelle {tableInfo.DisplayName} kann verwendet werden und muss nicht neu erzeugt werden.", UserMessageSeverity.Information);
            controller.TransformSqlFields(tableInfo);
            OnTableExportFinishedTable(tableInfo.ObjectId, true);
        }
        else
        {
            OnUserMessage($"Tabelle {tableInfo.DisplayName} wird neu erzeugt.", UserMessageSeverity.Information);
            // On rebuild, the index dictionary starts empty and the existing import table is
            // renamed; then the table, its defaults and its records are created.
            tableInfo.IndexesDictionary = new Dictionary<string, string>();
            controller.RenameImportTable(SourceOrgDbController.TableInfoDictionary, tableInfo);
            controller.CreateSqlTable(tableInfo);
            controller.AddSqlDefaults(tableInfo);
            ExportRecords(controller, tableInfo, targetTable);
        }

        // FieldsDictionary is unusable after this, so any work that reads it must run before this
        // method, as in SynchronizeTenantRecordsAndCreateOrReuseSqlTable.
        tableInfo.FieldsDictionary = null!;
    }

    /// <summary>
    /// Copies records only if RecordsFromOdb or RecordsFromSql is set. The table controller gets
    /// the source database information, the options and the target SQL database name. Its messages
    /// join the warning summary, and its status events are re-raised to this runner's subscribers
    /// through a local function, which is unsubscribed before disposal.
    /// </summary>
    private void ExportRecords(SqlExportController controller, TableInformation tableInfo, Table table)
    {
        _logger.Debug($"Exporting records for table '{tableInfo.Oid}'");
        if (IsOptionNotSet(ExportOptionsInternal.RecordsFromOdb) && IsOptionNotSet(ExportOptionsInternal.RecordsFromSql))
        {
            _logger.Info($"Exportvorgang für Tabelle {tableInfo.DisplayName} wird übersprungen.");
            return;
        }

        TableExportController tableExportController = new(controller, SourceOrgDbController.GetDatabaseInformation(), tableInfo, table, Options)
        {
            SourceSqlDatabaseName = TargetSqlDatabaseName!
        };
        tableExportController.UserMessage += OnUserMessageCallback;
        tableExportController.TableExportStatus += ExportStatusDelegate;

        // Do the export
        tableExportController.ExportRecords(controller);

        tableExportController.TableExportStatus -= ExportStatusDelegate;
        tableExportController.Dispose();
        return;

        void ExportStatusDelegate(object? sender, TableExportEventArgs args)
        {
            _tableExportStatus?.Invoke(sender, args);
        }
    }

    /// <summary>
    /// Creates each trigger separately. A failing trigger is reported as an error, and the
    /// remaining triggers are still created.
    /// </summary>
    private void CreateOrgTriggers(TableInformation tableInfo)
    {
        foreach (var orgTrigger in tableInfo.NewTriggersDictionary.Keys)
        {
            try
            {
                OnUserMessage($"Erzeuge Trigger {orgTrigger}", UserMessageSeverity.Information);
                TargetSqlController.ExecuteCommand(tableInfo.NewTriggersDictionary[orgTrigger], OrgSqlExecuteOptionsEnum.Replicate);
            }
            catch(Exception ex)
            {
                OnUserMessage($"Fehler beim erzeugen Trigger {orgTrigger}: '{ex.Message}'", UserMessageSeverity.Error);
            }
        }
    }

    /// <summary>
    /// For a table with a record permission request of the given type, builds a trigger statement
    /// that recomputes the redundant read-list column for inserted rows. It also adds the same SET
    /// part and condition to the pending update that FillRedundantFields runs. It is called once
    /// per permission type, so the results add up.
    /// </summary>
    private void CreateRecordPermissionRedundantTriggerCommands(TableInformation tableInfo, Table targetTable, PermissionTypes permissionType)
    {
        if (!SourceOrgDbController.HasRecordPermissionsFeature || ExportControllerBase.GetTableRecordPermPrq(targetTable, permissionType) == null)
            return;

        // Für Debug-Zwecke
        string debugTimeStamp = "";
        // The debug option appends the current time to each computed read list.
        if (IsOptionSet(ExportOptionsInternal.DebugReadPermissionTriggers))
        {
            debugTimeStamp = " + ' ' + CONVERT(nvarchar, GETDATE(), 13)";
        }

        string redundantFieldName = ExportControllerBase.GetRecordPermFieldBase(permissionType) + tableInfo.Name;
        string updateHeader = "UPDATE " + SqlControllerBase.B(tableInfo.Name);
        OnUserMessage($"Definiere Trigger für Datensatz-Leseberechtigung in Tabelle {tableInfo.DisplayName}.", UserMessageSeverity.Information);

        string updateColumns = OrgDbController.GetUpdateColumnsForParserRequest(ExportControllerBase.GetTableRecordPermPrq(targetTable, permissionType));

        string updateExpression = ExportControllerBase.GetTableRecordPermPrq(targetTable, permissionType).get_SqlExpression(OrgDbSqlExpressionEnum.orgSqlExpressionSelectColumn) + debugTimeStamp;
        // Truncates to the read-list length, so the value fits the column created with
        // READLIST_FIELD_TYPE.
        updateExpression = $"SUBSTRING({updateExpression}, 1, {Definitions.READLIST_FIELD_STRINGLENGTH_STRING})";
        // If the length of the string changes, also the type in AppendRecordPermissionField must be changed

        SqlExportControllerBase.GetRedundantFieldUpdateCommandAndCondition(redundantFieldName, updateExpression, out string commandPart, out string commandCondition);

        // The statement reads the inserted pseudo-table, so it belongs inside a trigger on this
        // table. It is collected in RedundantTriggerCommands and not executed here.
        string commandString = updateColumns + Environment.NewLine + updateHeader + Environment.NewLine
            + "SET " + commandPart + Environment.NewLine
            + "WHERE " + SqlControllerBase.B(tableInfo.Name) + "." + SqlControllerBase.B("__Org_RecordNo") + " IN (SELECT inserted." + SqlControllerBase.B("__Org_RecordNo") + " FROM inserted)"
            + Environment.NewLine + Environment.NewLine;

        tableInfo.RedundantTriggerCommands += commandString;

        string updateCommands = tableInfo.RedundantUpdateCommands;
        tableInfo.RedundantUpdateCommands = SqlExportControllerBase.AppendUpdateCommand(ref updateCommands, commandPart);

        string redundantUpdateConditions = tableInfo.RedundantUpdateConditions;
        tableInfo.RedundantUpdateConditions = SqlExportControllerBase.AppendUpdateCondition(ref redundantUpdateConditions, commandCondition);
    }

    /// <summary>
    /// Creates a SQL check constraint for every field save check that translates to SQL and uses
    /// only this table's fields. The others are reported as warnings and left unchecked in SQL.
    /// With table field tenant storage, a constraint on __Org_Tenants is added at the end.
    /// </summary>
    private void CreateSqlSaveCheckConstraints(SqlExportController controller, TableInformation tableInfo, Table targetTable)
    {
        // Field Constraints
        foreach (Field targetField in targetTable.Fields)
        {
            ParserRequest request = targetField.SaveCheckParserRequest();
            if (request != null)
            {
                string constraintExpression = "";
                bool usesOtherTable = false;
                if (OrgDbController.IsParserRequestTranslatable(request, OrgDbSqlExpressionEnum.orgSqlExpressionFilled))
                {
                    constraintExpression = request.get_SqlExpression(OrgDbSqlExpressionEnum.orgSqlExpressionConstraint);
                    usesOtherTable = ParserRequestUsesOtherTable(request, targetTable);
                }

                if (usesOtherTable)
                {
                    OnUserMessage($"Der Prüfausdruck für das Feld {targetField.Name} in der Tabelle {tableInfo.DisplayName} bezieht sich auf eine andere Tabelle. Die SQL-Datenbank prüft die Gültigkeit dieses Felds nicht. Prüfausdruck: {request.Expression}", UserMessageSeverity.Warning);
                }
                else if (constraintExpression.Length > 0)
                {
                    controller.CreateSqlSaveCheckConstraint(tableInfo, targetField.Name, constraintExpression);
                }
                else
                {
                    OnUserMessage($"Der Prüfausdruck für das Feld {targetField.Name} in der Tabelle {tableInfo.DisplayName} konnte nicht nach SQL übersetzt werden. Die SQL-Datenbank prüft die Gültigkeit dieses Felds nicht. Prüfausdruck: {request.Expression}", UserMessageSeverity.Warning);
                }
            }
        }

        // Restricts tenants range to limit of supported operations by sql server
        // Only basic bitwise operations are supported, other operations are lost when passing bit through sql server type conversion.
        if (!IsTenantTable())
            return;
        // coalesce turns NULL into 0, so a row passes only with a non-null, non-zero tenant mask.
        var expr = $"(coalesce({SqlControllerBase.B(tableInfo.Name)}.{SqlControllerBase.B("__Org_Tenants")},(0) & -2)<>(0))";
        controller.CreateSqlSaveCheckConstraint(tableInfo, "__Org_Tenants", expr);
    }

    /// <summary>
    /// The tenant context applies only with more than one tenant and linked-table storage. Tenant
    /// index entries and the copy out of an old __Org_Tenants field run before
    /// CreateOrReuseSqlTable. That method needs FieldsDictionary and then clears it, and with
    /// linked storage it appends no __Org_Tenants field, so a reused table may lose that column. If
    /// the field was copied, the new-tenant list is cleared so records are not extended a second
    /// time.
    /// </summary>
    private void SynchronizeTenantRecordsAndCreateOrReuseSqlTable(SqlExportController controller, TableInformation tableInfo, Table targetTable)
    {
        bool isHandlingTenantContext = SourceOrgDbController.Tenants.Count > 1 && IsOptionSet(ExportOptionsInternal.LinkedTableTenantsStorage);

        string allNewTenants = "";
        if (isHandlingTenantContext)
        {
            var allExistingTenants = SourceOrgDbController.GetTenantOidList();
            allNewTenants = controller.GetNewTenantOidList(tableInfo, allExistingTenants);

            if (!string.IsNullOrEmpty(allNewTenants))
                controller.InsertNewTenantIndexEntries(tableInfo.Oid, allNewTenants);
            if (ImportFromTableFieldToLinkedTableTenantsStorage(controller, tableInfo)) // skip a later record modification
                allNewTenants = "";
        }

        CreateOrReuseSqlTable(controller, tableInfo, targetTable);

        if (isHandlingTenantContext)
        {
            controller.AddNewTenantsToRecordsWhereIncludeNewIsSet(tableInfo, allNewTenants);
            // The first tenant is the default for records that have none.
            Tenant defaultTenant = SourceOrgDbController.Tenants[0];
            controller.EnsureTenantForEachRecord(tableInfo, defaultTenant.Name, defaultTenant.Oid);
            controller.RemoveTenantLinkForDeletedRecords(tableInfo);
        }
    }

    /// <summary>
    /// Runs only if the SQL table still has an __Org_Tenants column. One SELECT per cookie is
    /// built, first cookie 0 with a fixed OID and then one for each tenant. They are joined with
    /// UNION ALL and inserted as Cookie and RecordNo rows into the linked __Org_Tenants table.
    /// Returns true when the copy ran.
    /// </summary>
    private bool ImportFromTableFieldToLinkedTableTenantsStorage(SqlExportController controller, TableInformation tableInfo)
    {
        if (!tableInfo.FieldsDictionary.ContainsKey("__Org_Tenants"))
            return false;

        string selectSql = "";
        OnUserMessage("Importiere Mandanteninformationen aus Tabellenfeld __Org_Tenants in verknüpfte Tabelle __Org_Tenants", UserMessageSeverity.Information);
        AppendToList(SqlControllerBase.ImportTenantFromTableFieldToLinkedTableTenantsStorageQuery(tableInfo, 0, "{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}", GetTenantMask(0)), ref selectSql, separator: "UNION ALL\r\n");
        foreach (Tenant tenant in SourceOrgDbController.Tenants)
            AppendToList(SqlControllerBase.ImportTenantFromTableFieldToLinkedTableTenantsStorageQuery(tableInfo, tenant.SqlCookie, tenant.Oid, GetTenantMask(tenant.SqlCookie)), ref selectSql, separator: "UNION ALL\r\n");

        string insertCommand = $"INSERT INTO {SqlControllerBase.B("__Org_Tenants")}" + Environment.NewLine +
                               $"({SqlControllerBase.B("Cookie")}, {SqlControllerBase.B("RecordNo")})" + Environment.NewLine +
                               selectSql;
        controller.ExecuteCommand(insertCommand, OrgSqlExecuteOptionsEnum.Normal);
        return true;
    }

    /// <summary>
    /// The reverse direction. With table field storage and an existing linked __Org_Tenants table,
    /// the column is set to the OR of one CASE term per cookie. A record linked to cookies 0 and 2
    /// gets 1|4 = 5; with no link every term is 0.
    /// </summary>
    private void ImportFromLinkedTableToTableFieldTenantsStorage(SqlExportController controller, TableInformation tableInfo)
    {
        if (!IsTenantTable())
            return;
        if (!SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_Tenants"))
            return;

        string recordSetString = "";
        OnUserMessage("Importiere Mandanteninformationen aus verknüpfter Tabelle __Org_Tenants in Tabellenfeld __Org_Tenants", UserMessageSeverity.Information);
        AppendToList(ImportTenantFromLinkedTableToTableFieldTenantsStorageQuery(tableInfo, 0, "{FFFFFFFF-FFFF-FFFF-FFFF-FFFFFFFFFFFF}"), ref recordSetString, separator: "|\r\n");
        foreach (Tenant tenant in SourceOrgDbController.Tenants)
        {
            AppendToList(ImportTenantFromLinkedTableToTableFieldTenantsStorageQuery(tableInfo, tenant.SqlCookie, tenant.Oid), ref recordSetString, separator: "|\r\n");
        }
        string updateCommand = $"UPDATE {SqlControllerBase.B(tableInfo.Name)}" + Environment.NewLine +
                               $"SET {SqlControllerBase.F(tableInfo.Name, "__Org_Tenants")} =" + Environment.NewLine +
                               $"{recordSetString}";
        // Runs directly on the data connection, and its out value is discarded.
        controller.DataConnection.Execute(updateCommand, out _);
    }

    /// <summary>
    /// Yields the cookie's mask when the record is linked to the tenant through __Org_TenantIndex,
    /// which maps table and tenant OID to a cookie, and __Org_Tenants, which maps a cookie to a
    /// record number; otherwise 0.
    /// </summary>
    private string ImportTenantFromLinkedTableToTableFieldTenantsStorageQuery(TableInformation tableInfo, int cookie, string tenantOid)
        => $"(CASE WHEN EXISTS(SELECT *" + Environment.NewLine +
           $"\tFROM {SqlControllerBase.B("__Org_TenantIndex")}, {SqlControllerBase.B("__Org_Tenants")}" + Environment.NewLine +
           $"\tWHERE {SqlControllerBase.F("__Org_TenantIndex", "TableOid")} = '{tableInfo.Oid}'" + Environment.NewLine +
           $"\tAND {SqlControllerBase.F("__Org_TenantIndex", "TenantOid")} = '{tenantOid}'" + Environment.NewLine +
           $"\tAND {SqlControllerBase.F("__Org_TenantIndex", "Cookie")} = {SqlControllerBase.F("__Org_Tenants", "Cookie")}" + Environment.NewLine +
           $"\tAND {SqlControllerBase.F(tableInfo.Name, "__Org_RecordNo")} = {SqlControllerBase.F("__Org_Tenants", "RecordNo")}" + Environment.NewLine +
           $")" + Environment.NewLine +
           $"THEN {GetTenantMask(cookie)} ELSE 0 END{Environment.NewLine}";

    /// <summary>
    /// Bit for a tenant cookie: 2 to the power of cookie, computed as exp(cookie times ln 2) and
    /// rounded, so 0 gives 1, 3 gives 8 and 30 gives 1073741824. Cookies of 31 and above all map to
    /// -(2^30) times 2 = -2147483648, the sign bit, which still fits an int.
    /// </summary>
    private static int GetTenantMask(int cookie)
    {
        if (cookie >= 31)
        {
            const int minTenantMaskCookie = 30;
            const int minTenantMaskBase = 2;
            return -Convert.ToInt32(Math.Round(Math.Exp(minTenantMaskCookie * Math.Log(minTenantMaskBase)))) * minTenantMaskBase;
        }
        return Convert.ToInt32(Math.Round(Math.Exp(cookie * Math.Log(2))));
    }

    /// <summary>
    /// Drops the original SQL table only in an in-place export that takes records from SQL, for a
    /// rebuilt table that still has a source name; phase 1 has already copied its records by then.
    /// Clearing SourceTableName stops a second call from dropping it again.
    /// </summary>
    private void DropSourceTable(TableInformation tableInfo)
    {
        if (IsOptionNotSet(ExportOptionsInternal.RecordsFromSql) || !tableInfo.ImportTableExists || IsOptionNotSet(ExportOptionsInternal.ExportInplace) || tableInfo.ReuseTable || string.IsNullOrEmpty(tableInfo.SourceTableName))
            return;

        OnUserMessage($"Lösche Original-Tabelle '{tableInfo.SourceTableName}'.", UserMessageSeverity.Information);
        TargetSqlController.ExecuteCommand("DROP TABLE " + SqlControllerBase.B(tableInfo.SourceTableName) + " ", OrgSqlExecuteOptionsEnum.Normal);
        tableInfo.SourceTableName = "";
    }

    /// <summary>
    /// Uses the same conditions as DropSourceTable, except the source name check. It re-creates on
    /// the rebuilt table the non-Org triggers recorded for the old table.
    /// </summary>
    private void CreateSourceTableTriggers(TableInformation tableInfo)
    {
        if (IsOptionNotSet(ExportOptionsInternal.RecordsFromSql))
            return;
        if (!tableInfo.ImportTableExists)
            return;
        if (IsOptionNotSet(ExportOptionsInternal.ExportInplace))
            return;
        if (tableInfo.ReuseTable)
            return;

        OnUserMessage($"Erzeuge Fremd-Trigger für Tabelle {tableInfo.DisplayName}", UserMessageSeverity.Information);
        // Org triggers are filtered out here; ExportTable4 creates them from
        // NewTriggersDictionary.
        foreach (var triggerName in tableInfo.TriggersDictionary.Keys.Where(p => !OrgDbController.IsOrgTrigger(p)))
        {
            TargetSqlController.ExecuteCommand(tableInfo.TriggersDictionary[triggerName], OrgSqlExecuteOptionsEnum.Replicate);
        }
    }

    /// <summary>
    /// Combines all collected SET parts into one UPDATE with the collected conditions, then clears
    /// both so a repeated call does nothing.
    /// </summary>
    private void FillRedundantFields(TableInformation tableInfo)
    {
        if (string.IsNullOrEmpty(tableInfo.RedundantUpdateCommands))
            return;

        OnUserMessage($"Fülle redundante Felder in Tabelle {tableInfo.DisplayName}", UserMessageSeverity.Information);
        string commandString = "UPDATE " + SqlControllerBase.B(tableInfo.Name) + Environment.NewLine
                               + tableInfo.RedundantUpdateCommands + Environment.NewLine
                               + "WHERE " + tableInfo.RedundantUpdateConditions;
        TargetSqlController.ExecuteCommand(commandString, OrgSqlExecuteOptionsEnum.Normal);

        tableInfo.RedundantUpdateCommands = "";
        tableInfo.RedundantUpdateConditions = "";
    }

    /// <summary>
    /// With table field storage, the linked tenant tables are dropped, index table first, after
    /// stage 1 has copied their content into each table.
    /// </summary>
    private void CheckDeleteTenantsTable()
    {
        if (IsOptionSet(ExportOptionsInternal.LinkedTableTenantsStorage))
            return;

        if (SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_TenantIndex"))
        {
            OnUserMessage("Interne Benutzermarkierungs-Index-Tabelle (__Org_TenantIndex) wird gelöscht.", UserMessageSeverity.Information);
            TargetSqlController.ExecuteCommand("DROP TABLE dbo." + SqlControllerBase.B("__Org_TenantIndex"), OrgSqlExecuteOptionsEnum.Normal);
        }

        if (SourceOrgDbController.TableInfoDictionary.ContainsKey("__Org_Tenants"))
        {
            OnUserMessage("Interne Benutzermarkierungs-Tabelle (__Org_Tenants) wird gelöscht.", UserMessageSeverity.Information);
            TargetSqlController.ExecuteCommand("DROP TABLE dbo." + SqlControllerBase.B("__Org_Tenants"), OrgSqlExecuteOptionsEnum.Normal);
        }
    }

    /// <summary>
    /// Needs the UpdateFullTexts option and the FT license. Only the exception with the HRESULT in
    /// the filter is caught and shown as a cancel warning; other errors propagate.
    /// </summary>
    private void CheckUpdateDocExtensionAndTextFieldContents()
    {
        if (IsOptionNotSet(ExportOptionsInternal.UpdateFullTexts))
            return;
        if (!SourceOrgDbController.Licenses.Contains("FT"))
            return;

        try
        {
            OnUserMessage("Aktualisiere Feld DocExtension in interner Tabelle __Org_Documents", UserMessageSeverity.Information);
            SourceOrgDbController.Documents.UpdateDocExtension();
            OnUserMessage("Aktualisiere Feld DocText in interner Tabelle __Org_Documents", UserMessageSeverity.Information);
            SourceOrgDbController.Documents.UpdateDocText();
        }
        catch (Exception ex) when (ex.HResult == unchecked((int)0x8004104D))
        {
            OnUserMessage("Aktualisierung der Dokument-Felder auf Nutzerwunsch abgebrochen. Die Übernahme der Strukturänderungen sollte zu einem späteren Zeitpunkt erneut durchgeführt werden.", UserMessageSeverity.Warning);
        }
    }

    /// <summary>
    /// Without ExportInplace it only reports success. In place, it closes the target connection if
    /// one was created, clears the source's error log, resets field SQL names and closes the
    /// database unless CreatedWithDatabase is set.
    /// </summary>
    private void FinishWork()
    {
        if (IsOptionNotSet(ExportOptionsInternal.ExportInplace))
        {
            OnUserMessage("", UserMessageSeverity.Information);
            OnUserMessage(Properties.Resources.Text_ExportSuccessful, UserMessageSeverity.Information);
        }
        else
        {

            OnUserMessage(Properties.Resources.Text_SaveChangesToDb, UserMessageSeverity.Information);
            OnUserMessage("", UserMessageSeverity.Information);
            OnUserMessage(Properties.Resources.Text_ReinitializingConnection, UserMessageSeverity.Information);

            if (_targetSqlController != null)
            {
                TargetSqlController.CloseConnection();
            }

            // Remove old errors created by the improper restructuring
            SourceOrgDbController.OrgDatabase.ClearErrorLog();
            OnUserMessage(Properties.Resources.Text_SaveStructChangesToOdb, UserMessageSeverity.Information);
            SourceOrgDbController.OrgDatabase.ResetFieldSqlNames();

            if (!SourceOrgDbController.CreatedWithDatabase)
                SourceOrgDbController.CloseDatabase();
            OnUserMessage(Properties.Resources.Text_StructuralChangesSuccessful, UserMessageSeverity.Information);
        }
    }

    /// <summary>
    /// Joins items with a separator and puts none before the first item: "" plus a gives a, then a
    /// plus ", " plus b gives "a, b".
    /// </summary>
    private static void AppendToList(string item, ref string list, string separator = ", ")
    {
        if (list == "")
            list = item;
        else
            list = list + separator + item;
    }

    /// <summary>
    /// SQL literal used as the default for NOT NULL index fields. Dates use a fixed conversion
    /// whose syntax depends on whether SqlMajorVersion is Version2K. An unknown type throws
    /// OperationCanceledException, which cancels the export.
    /// </summary>
    private string GetEmpty(int valueType)
    {
        switch (valueType)
        {
            case (int)OrgDbValTypesEnum.orgDbValTypeString:
                return "''";
            case (int)OrgDbValTypesEnum.orgDbValTypeInteger:
            case (int)OrgDbValTypesEnum.orgDbValTypeYesNo:
                return "0";
            case (int)OrgDbValTypesEnum.orgDbValTypeReal:
                return "0.0";
            case (int)OrgDbValTypesEnum.orgDbValTypeDate:
                return TargetSqlController.SqlMajorVersion == ComponentModel.SqlServerVersion.Version2K ? "convert(datetime,'18991230')" : "convert([datetime],'18991230',(0))";
            case (int)OrgDbValTypesEnum.orgDbValTypeReference:
                return "NULL";
            default:
                throw new OperationCanceledException($"Ungültiger OrgDbServer-Feldtyp: {valueType}");
        }
    }

    /// <summary>
    /// SQL column type per value type: a string of length 40 becomes nvarchar(40) and length 0
    /// becomes nvarchar(max). Unknown maps to an empty string, and any other value throws
    /// OperationCanceledException.
    /// </summary>
    private static string GetDataType(int valueType, int stringLength)
    {
        switch (valueType)
        {
            case (int)OrgDbValTypesEnum.orgDbValTypeUnknown:
                return string.Empty;
            case (int)OrgDbValTypesEnum.orgDbValTypeString:
                return stringLength == 0 ? "nvarchar(max)" : "nvarchar(" + stringLength + ")";
            case (int)OrgDbValTypesEnum.orgDbValTypeInteger:
                return "int";
            case (int)OrgDbValTypesEnum.orgDbValTypeReal:
                return "float";
            case (int)OrgDbValTypesEnum.orgDbValTypeDate:
                return "datetime";
            case (int)OrgDbValTypesEnum.orgDbValTypeYesNo:
                return "bit";
            case (int)OrgDbValTypesEnum.orgDbValTypeReference:
                return "uniqueidentifier";
            default:
                throw new OperationCanceledException($"Ungültiger OrgDbServer-Feldtyp: {valueType}");
        }
    }

    /// <summary>
    /// Only string fields pass their length; all other fields pass 0.
    /// </summary>
    private static string GetFieldDataType(Field field) => GetDataType((int)field.Type, field.Type == OrgDbFieldTypesEnum.orgDbFieldTypeString ? field.StringLength : 0);

    private static int GetFieldStringLength(Field pField)
    {
        if (pField.Type != OrgDbFieldTypesEnum.orgDbFieldTypeString)
            return 0;

        return pField.StringLength;
    }

    private static string GetIndexDataType(Index pIndex) => GetDataType((int)pIndex.KeyValType, GetIndexStringLength(pIndex));

    /// <summary>
    /// A string index with length 0 gets length 1, so its column is nvarchar(1) rather than
    /// nvarchar(max).
    /// </summary>
    private static int GetIndexStringLength(Index pIndex)
    {
        if (pIndex.KeyValType != OrgDbValTypesEnum.orgDbValTypeString)
            return 0;

        int stringLength = pIndex.StringLength;

        if (stringLength == 0)
            stringLength = 1;

        return stringLength;
    }

    /// <summary>
    /// True if the Parent.Parent of any used field is not this table object, compared by reference.
    /// </summary>
    private static bool ParserRequestUsesOtherTable(ParserRequest parserRequest, Table table)
        => ((Field[])parserRequest.UsedFields).Any(pField => pField.Parent!.Parent != table);

    /// <summary>
    /// Error report: the HRESULT as eight hex digits, the message, then any SQL errors collected by
    /// the target controller. Reading TargetSqlController creates it if the failure came before it
    /// existed.
    /// </summary>
    private void OnErrorMessage(Exception ex)
    {
        OnUserMessage($"Fehler {ex.HResult:x8}", UserMessageSeverity.Error);
        OnUserMessage("Err.Description: " + ex.Message, UserMessageSeverity.Error);
        if (TargetSqlController.HasErrors)
        {
            OnUserMessage("Export ADO Errors:", UserMessageSeverity.Information);
            foreach (string errorDescription in TargetSqlController.ErrorDescriptions)
            {
                OnUserMessage(errorDescription, UserMessageSeverity.Information);
            }
        }

        OnUserMessage($"OrgErrorTexts: {ex.HResult}", UserMessageSeverity.Information);
    }

    /// <summary>
    /// Prints the collected warnings once under a singular or plural heading; prints nothing when
    /// none were recorded.
    /// </summary>
    private void LogWarnings()
    {
        if (_countWarnings == 0)
            return;

        OnUserMessage("", UserMessageSeverity.Information);
        OnUserMessage(_countWarnings == 1
            ? "Es ist eine Warnung oder ein Fehler aufgetregen:"
            : $"Es sind {_countWarnings} Warnungen oder Fehler aufgetreten:", UserMessageSeverity.Information);

        OnUserMessage(_warnings.ToString(), UserMessageSeverity.Information);
    }

    /// <summary>
    /// Public as well. It touches the target controller only if one exists, but reading
    /// SourceOrgDbController creates one when none exists yet.
    /// </summary>
    public void CleanupExport()
    {
        LogWarnings();

        _targetSqlController?.CloseConnection();
        SourceOrgDbController.CloseReadTransaction();

        _protocol?.Close();
        _protocol = null;
    }

    /// <summary>
    /// Base disposal runs on every call. This class's part runs once and releases the source
    /// controller only when called with disposing set to true.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        base.Dispose(disposing);
        if (_isDisposed)
            return;

        if (disposing)
        {
            SourceOrgDbController.Dispose();
        }

        _isDisposed = true;
    }
}
