/*
 * Runs a metadata export from an opened source database into several target contexts. RunAsync
 * first starts the protocol, opens OrgDatabase, makes sure a metadata context can be found, and
 * records the current user's id. It then runs one step per option flag in a fixed order, and the
 * database permission step runs on every run. Each step builds an exporter from a connection
 * string taken from a ComponentFactory service and from OrgDatabase, attaches this controller's
 * handlers, runs the exporter and detaches the handlers again. The handlers turn exporter events
 * into user messages chosen by the element type's simple name, forward progress, and buffer
 * warnings. CleanupExport shows those warnings and closes the database and the protocol when the
 * run ends.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.ComponentModel;
using braraVio.Core.MetadataExport.Controller;
using braraVio.Core.Exporter.ComponentModel;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Interop.DbServer;
using braraVio.Licensing.Contracts;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Shared;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Controllers;
using braraVio.SqlExport.Engine.Properties;
using braraVio.Security.Contracts;
using CoreResources = braraVio.Core.Resources.Properties.Resources;

namespace braraVio.SqlExport.Engine
{
  /// <summary>
  /// Holds one source database, one protocol writer and one warning buffer per run. RunAsync sets
  /// all three up and CleanupExport tears them down, so the other members assume they are called
  /// between those two points.
  /// </summary>
  public sealed class MetadataExport : ControllerBase
  {
    #region static metadataexport members

    private static readonly ILog _logger = LoggerExtensions.Logger(typeof (MetadataExport));

    #endregion


    #region metadataexport members

    /// <summary>
    /// Set only by Dispose and read only there.
    /// </summary>
    private bool _isDisposed;
    /// <summary>
    /// Created by StartProtocoll at the start of each run, and closed and set back to null by
    /// CleanupExport, so it is null between runs.
    /// </summary>
    private ProtocolWriter _protocol;
    /// <summary>
    /// Reset to 0 at the start of RunAsync and raised by ExporterOnUserMessage for each message of
    /// Warning severity or higher. ShowWarnings reads it to decide whether there is anything to
    /// report.
    /// </summary>
    private int _countWarnings;
    private Database _database;
    /// <summary>
    /// Receives one line per counted warning, in arrival order. ShowWarnings prints the whole
    /// buffer as a single message.
    /// </summary>
    private readonly StringBuilder _warnings = new StringBuilder();
    #endregion


    #region Properties

    public int DocumentsPerCall { get; set; } = 100;

    #endregion


    #region Constructor

    public MetadataExport(MetadataExportOptions options)
      : base(options)
    {
      // These flags decide which export steps RunAsync runs and whether the verbose handlers are
      // attached.
      MetadataOptions = options;
    }

    #endregion


    #region more Properties

    public Guid CurrentUserObjectId { get; set; }
    public string DatabasePath { get; set; }
    public string DefaultTenantName { get; set; }
    public string DefaultPassword { get; set; }
    public Guid DefaultTenantObjectId { get; set; }

    /// <summary>
    /// Read from the executing assembly's file each time it is accessed. RunAsync puts it in the
    /// start banner.
    /// </summary>
    public static string FileVersion => FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;

    public bool HasValidDefaultTenant { get; set; }

    /// <summary>
    /// Tests only the Verbose bit. For example, Tables|Verbose gives true and Tables alone gives
    /// false.
    /// </summary>
    public bool IsVerbose => (MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose;

    public string MasterTenantProperty { get; set; }

    /// <summary>
    /// Passed unchanged to the TableExporter constructor.
    /// </summary>
    public int LimitUserMarks { get; set; }

    public string OdbxFilePath { get; set; }

    /// <summary>
    /// Replacing the database closes the one held before. Assigning null therefore closes the
    /// current database, and assigning the object already held also closes it before storing it
    /// again.
    /// </summary>
    public Database OrgDatabase
    {
      get { return _database; }
      set
      {
        if (_database != null) {
          CloseDatabase();
        }

        _database = value;
      }
    }

    public string Password { get; set; }

    public TenantInfo SelectedTenant { get; set; }
    public string UserName { get; set; }

    protected override ILog Logger => _logger;

    #endregion


    #region Public Methods

    /// <summary>
    /// Any step that throws ends the whole run, and no later step runs. A cancellation is logged
    /// and reported but not rethrown, so the caller sees a normal completion. Any other exception
    /// is logged and reported with its HResult and then rethrown. CleanupExport runs on every path.
    /// </summary>
    public async Task RunAsync()
    {
      try {
        // Runs before the first message is sent and passes this controller to the writer.
        StartProtocoll();

        _logger.Info("Start Metadata Export");

        // Only the counter is reset here; the text buffer keeps whatever it already holds.
        _countWarnings = 0;

        Stopwatch stopWatch = new Stopwatch();
        stopWatch.Start();

        OnUserMessage($"{Resources.Text_Start}: {DateTime.Now}", UserMessageSeverity.Info);
        OnUserMessage(Resources.Text_SqlExportVersion + " " + FileVersion, UserMessageSeverity.Info);
        OnUserMessage("", UserMessageSeverity.Info);

        // Keeps a database that was assigned before the run; otherwise it opens one from
        // DatabasePath with UserName and Password.
        OpenOrgDatabase();

        // Every later step calls GetService<IMetadataContext>. A context is therefore created from
        // OdbxFilePath and logged in with the same credentials only when no such service is
        // registered yet.
        if (!ComponentFactory.HasService<IMetadataContext>()) {
          MetadataContextFactory.CreateFromFile(OdbxFilePath, null, true)
            .Login(new NetworkCredential(UserName, Password), null);
        }

        var user = OrgDatabase.Users.CurrentUser;

        // Without a current user the run stops here. The general catch reports and rethrows the
        // exception, and cleanup still closes the database.
        if (user == null) {
          throw new UnauthorizedAccessException();
        }

        // Has to be set before any exporter is built, because several exporters copy it into
        // UserObjectId when they are constructed.
        CurrentUserObjectId = user.ObjectId();

        // A flag counts as set only if all its bits are present in MetadataOptions.
        if ((MetadataOptions & MetadataExportOptions.DatabaseOptions) == MetadataExportOptions.DatabaseOptions) {
          await ExportDatabasePropertiesAsync();
        }

        // Forces a full collection between steps so the objects of the previous exporter are
        // reclaimed before the next one starts.
        GC.Collect();

        if ((MetadataOptions & MetadataExportOptions.Licenses) == MetadataExportOptions.Licenses) {
          await ExportLicensesAsync();
        }

        GC.Collect();

        if ((MetadataOptions & MetadataExportOptions.Security) == MetadataExportOptions.Security) {
          await ExportSecurityContextAsync(IsVerbose);
        }

        // No flag guards this step, so database permissions are assigned on every run, after the
        // security step.
        await ExportDatabasePermissionsAsync(IsVerbose);

        if ((MetadataOptions & MetadataExportOptions.Tenants) == MetadataExportOptions.Tenants) {
          await ExportTenantsAsync(IsVerbose);
        }

        if ((MetadataOptions & MetadataExportOptions.PersistVars) == MetadataExportOptions.PersistVars) {
          await ExportPersistedVariablesAsync(IsVerbose);
        }

        if ((MetadataOptions & MetadataExportOptions.Tables) == MetadataExportOptions.Tables) {
          await ExportTablesAsync(IsVerbose);
        }

        if ((MetadataOptions & MetadataExportOptions.CustomFunctions) == MetadataExportOptions.CustomFunctions) {
          await ExportCustomFunctionAsync(IsVerbose);
        }

        OnUserMessage("", UserMessageSeverity.Info);
        OnUserMessage($"{Resources.Text_Finished}: {DateTime.Now}", UserMessageSeverity.Info);
        stopWatch.Stop();
        OnUserMessage($"{Resources.Text_Duration}: {TimeSpan.FromMilliseconds(stopWatch.ElapsedMilliseconds):g}", UserMessageSeverity.Info);
        OnUserMessage("", UserMessageSeverity.Info);
        OnUserMessage("", UserMessageSeverity.Info);

        _logger.Info("Finish");

        // speicher freigeben
        GC.Collect();
      }
      catch (OperationCanceledException e) {
        _logger.Error(e);
        // The run stops at the step that was cancelled, and CleanupExport still shows any warnings
        // gathered so far.
        OnUserMessage(Resources.Text_ExportIsBeingCanceled, UserMessageSeverity.Error);
      }
      catch (Exception e) {
        _logger.Error(e);
        OnUserMessage("", UserMessageSeverity.Info);
        OnUserMessage(Resources.Text_ErrorOccuredOnExport, UserMessageSeverity.Error);
        OnErrorMessage(e);
        // A bare throw keeps the original stack trace for the caller.
        throw;
      }
      finally {
        // Closes the database even when it was assigned before RunAsync began, because
        // CloseDatabase does not tell the two cases apart.
        CleanupExport();
      }
    }

    /// <summary>
    /// Always attaches EntityExecuting and EntryExecuted, and attaches EntityExecuted and
    /// EntryExecuting only when the Verbose flag is set. This runs the exporter's synchronous
    /// Execute.
    /// </summary>
    private async Task ExportBinaryObjectsAsync(bool isVerbose)
    {
      OnUserMessage("", UserMessageSeverity.Info);

      // The await using declaration disposes the exporter at the end of the method, after the
      // finally block has detached the handlers.
      await using var exporter = new BinaryObjectsExporter(ComponentFactory.GetService<IMetadataContext>().ConnectionString, OrgDatabase);

      try
      {
        exporter.EntityExecuting += ExporterOnEntityExecuting;
        exporter.EntryExecuted += ExporterOnEntryExecuted;

        // This test must match the one in the finally block so that every attached handler is
        // removed again.
        if ((MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose)
        {
          exporter.EntityExecuted += ExporterOnEntityExecuted;
          exporter.EntryExecuting += ExporterOnEntryExecuting;
        }

        exporter.NotifyProgress += ExporterOnNotifyProgress;
        exporter.NotifySubProgress += ExporterOnNotifySubProgress;

        OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingBinaryObjects);

        exporter.Execute();
      }
      finally
      {
        // Stops the progress display even when Execute throws.
        OnProgressControl(ProgressControlAction.Stop, "");

        exporter.NotifyProgress -= ExporterOnNotifyProgress;
        exporter.NotifySubProgress -= ExporterOnNotifySubProgress;

        exporter.EntityExecuting -= ExporterOnEntityExecuting;
        exporter.EntryExecuted -= ExporterOnEntryExecuted;

        if ((MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose)
        {
          exporter.EntityExecuted -= ExporterOnEntityExecuted;
          exporter.EntryExecuting -= ExporterOnEntryExecuting;
        }
      }
    }

    /// <summary>
    /// Attaches only per-item completion and progress handlers, and passes the verbose choice to
    /// the exporter itself.
    /// </summary>
    private async Task ExportCustomFunctionAsync(bool isVerbose)
    {
      OnUserMessage("", UserMessageSeverity.Info);
      OnUserMessage(Resources.Text_SynchronizingCustomFunctions, UserMessageSeverity.Info);

      await using var exporter = new CustomFunctionsExporter(ComponentFactory.GetService<IMetadataContext>().ConnectionString, OrgDatabase)
      {
        UserObjectId = CurrentUserObjectId
      };

      try
      {
        exporter.EntryExecuted += ExporterOnEntryExecuted;
        exporter.NotifyProgress += ExporterOnNotifyProgress;

        OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingCustomFunctions);
        await exporter.ExecuteAsync(isVerbose);
        // Sits inside the try block, so progress is stopped here only when ExecuteAsync succeeds.
        OnProgressControl(ProgressControlAction.Stop, "");
      }
      finally
      {
        exporter.EntryExecuted -= ExporterOnEntryExecuted;
        exporter.NotifyProgress -= ExporterOnNotifyProgress;
      }
    }

    /// <summary>
    /// Runs in two phases, tables first and then relations. Each phase has its own await using
    /// block, so the table exporter is disposed before the relations exporter is created.
    /// </summary>
    private async Task ExportTablesAsync(bool isVerbose)
    {
      OnUserMessage("", UserMessageSeverity.Info);

      await using (var tableExporter = new TableExporter(ComponentFactory.GetService<IMetadataContext>().ConnectionString, OrgDatabase, LimitUserMarks)
      {
        UserObjectId = CurrentUserObjectId
      })
      {
        try
        {
          tableExporter.EntityExecuting += ExporterOnEntityExecuting;
          tableExporter.EntryExecuting += ExporterOnEntryExecuting;

          // The reverse of the binary object step: the Executing events are always attached and
          // the Executed events only in verbose mode.
          if ((MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose)
          {
            tableExporter.EntityExecuted += ExporterOnEntityExecuted;
            tableExporter.EntryExecuted += ExporterOnEntryExecuted;
          }

          // The exporter drives the sub-progress display through OnSubProgressControl directly,
          // with no translating handler in between.
          tableExporter.ControlSubProgress += OnSubProgressControl;
          tableExporter.NotifyProgress += ExporterOnNotifyProgress;
          tableExporter.NotifySubProgress += ExporterOnNotifySubProgress;

          // Routes the table exporter's messages through ExporterOnUserMessage, so its warnings
          // are counted and buffered.
          tableExporter.UserMessage += ExporterOnUserMessage;

          OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingTables);
          // The main and sub-progress displays are both started before the export and both stopped
          // in the finally block.
          OnSubProgressControl(ProgressControlAction.Start, "");
          await tableExporter.ExecuteAsync();
        }
        finally
        {
          OnProgressControl(ProgressControlAction.Stop, "");
          OnSubProgressControl(ProgressControlAction.Stop, "");
          tableExporter.EntityExecuting -= ExporterOnEntityExecuting;
          tableExporter.EntryExecuting -= ExporterOnEntryExecuting;

          if ((MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose)
          {
            tableExporter.EntityExecuted -= ExporterOnEntityExecuted;
            tableExporter.EntryExecuted -= ExporterOnEntryExecuted;
          }

          tableExporter.ControlSubProgress -= OnSubProgressControl;
          tableExporter.NotifyProgress -= ExporterOnNotifyProgress;
          tableExporter.NotifySubProgress -= ExporterOnNotifySubProgress;

          tableExporter.UserMessage -= ExporterOnUserMessage;
        }
      }

      GC.Collect();

      // The relations exporter gets the same connection string and the same user id as the table
      // exporter.
      await using (var relationsExporter = new RelationsExporter(ComponentFactory.GetService<IMetadataContext>().ConnectionString, OrgDatabase)
      {
        UserObjectId = CurrentUserObjectId
      })
      {
        relationsExporter.EntityExecuting += ExporterOnEntityExecuting;
        relationsExporter.NotifyProgress += ExporterOnNotifyProgress;

        OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingRelations);
        await relationsExporter.ExecuteAsync();
        OnProgressControl(ProgressControlAction.Stop, "");

        relationsExporter.EntityExecuting -= ExporterOnEntityExecuting;
        relationsExporter.NotifyProgress -= ExporterOnNotifyProgress;
      }

      GC.Collect();
    }

    #endregion


    #region DriverInfoDataSeter

    private async Task ExportDatabasePropertiesAsync()
    {
      // IsVerbose is read once so that attaching and detaching the handlers test the same value.
      bool isVerbose = IsVerbose;

      await using var databaseExporter = new DatabaseExporter(ComponentFactory.GetService<IMetadataContext>().ConnectionString, OrgDatabase)
      {
        UserObjectId = CurrentUserObjectId
      };

      try
      {
        databaseExporter.EntityExecuting += ExporterOnEntityExecuting;
        databaseExporter.NotifyProgress += ExporterOnNotifyProgress;

        if (isVerbose)
        {
          databaseExporter.EntityExecuted += ExporterOnEntityExecuted;
          databaseExporter.EntryExecuted += ExporterOnEntryExecuted;
          databaseExporter.EntryExecuting += ExporterOnEntryExecuting;
        }

        OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingDatabaseOptions);
        await databaseExporter.ExecuteAsync();
      }
      finally
      {
        OnProgressControl(ProgressControlAction.Stop, "");
        databaseExporter.EntityExecuting -= ExporterOnEntityExecuting;
        databaseExporter.NotifyProgress -= ExporterOnNotifyProgress;

        if (isVerbose)
        {
          databaseExporter.EntityExecuted -= ExporterOnEntityExecuted;
          databaseExporter.EntryExecuted -= ExporterOnEntryExecuted;
          databaseExporter.EntryExecuting -= ExporterOnEntryExecuting;
        }
      }
    }

    /// <summary>
    /// Uses its own DatabaseExporter instance. It calls ExportDatabasePermissionsAsync instead of
    /// ExecuteAsync and attaches only the PermissionAssignment handlers, which react to permission
    /// types alone.
    /// </summary>
    private async Task ExportDatabasePermissionsAsync(bool isVerbose)
    {
      OnUserMessage("", UserMessageSeverity.Info);

      await using var databaseExporter = new DatabaseExporter(ComponentFactory.GetService<IMetadataContext>().ConnectionString, OrgDatabase)
      {
        UserObjectId = CurrentUserObjectId
      };

      if (isVerbose)
      {
        databaseExporter.EntryExecuted += PermissionAssignmentOnEntryExecuted;
        databaseExporter.EntryExecuting += PermissionAssignmentOnEntryExecuting;
      }

      // The entity-level handlers are attached whatever the verbose setting; the entry-level
      // handlers only in verbose mode.
      databaseExporter.EntityExecuted += PermissionAssignmentOnEntityExecuted;
      databaseExporter.EntityExecuting += PermissionAssignmentOnEntityExecuting;
      await databaseExporter.ExportDatabasePermissionsAsync();

      if (isVerbose)
      {
        databaseExporter.EntryExecuted -= PermissionAssignmentOnEntryExecuted;
        databaseExporter.EntryExecuting -= PermissionAssignmentOnEntryExecuting;
      }

      databaseExporter.EntityExecuted -= PermissionAssignmentOnEntityExecuted;
      databaseExporter.EntityExecuting -= PermissionAssignmentOnEntityExecuting;
    }

    /// <summary>
    /// Takes its connection string from the licensing context rather than the metadata context, and
    /// receives the user id through the constructor.
    /// </summary>
    private async Task ExportLicensesAsync()
    {
      OnUserMessage("", UserMessageSeverity.Info);

      await using var licenseExporter = new LicenseExporter(ComponentFactory.GetService<ILicensingContext>().ConnectionString, CurrentUserObjectId, OrgDatabase);
      try
      {
        licenseExporter.EntityExecuted += ExporterOnEntityExecuted;
        licenseExporter.EntityExecuting += ExporterOnEntityExecuting;
        licenseExporter.EntryExecuting += ExporterOnEntryExecuting;

        await licenseExporter.ExecuteAsync();
      }
      finally
      {
        licenseExporter.EntityExecuted -= ExporterOnEntityExecuted;
        licenseExporter.EntityExecuting -= ExporterOnEntityExecuting;
        licenseExporter.EntryExecuting -= ExporterOnEntryExecuting;
      }

      GC.Collect();
    }

    /// <summary>
    /// Exports permissions first and users second, both against the security context's connection
    /// string. Each exporter is detached in its own finally block.
    /// </summary>
    private async Task ExportSecurityContextAsync(bool isVerbose)
    {
      OnUserMessage("", UserMessageSeverity.Info);
      OnUserMessage(Resources.Text_SynchronizingSecurity, UserMessageSeverity.Info);
      OnUserMessage("", UserMessageSeverity.Info);

      var connectionString = ComponentFactory.GetService<ISecurityContext>().ConnectionString;

      await using var permissionsExporter = new PermissionExporter(connectionString, OrgDatabase);

      try
      {
        permissionsExporter.EntityExecuted += ExporterOnEntityExecuted;
        permissionsExporter.EntityExecuting += ExporterOnEntityExecuting;

        permissionsExporter.EntryExecuted += ExporterOnEntryExecuted;
        permissionsExporter.EntryExecuting += ExporterOnEntryExecuting;

        permissionsExporter.NotifyProgress += ExporterOnNotifyProgress;

        OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingPermissions);
        await permissionsExporter.ExecuteAsync();
        OnProgressControl(ProgressControlAction.Stop, "");
      }
      finally
      {
        permissionsExporter.NotifyProgress -= ExporterOnNotifyProgress;

        permissionsExporter.EntityExecuted -= ExporterOnEntityExecuted;
        permissionsExporter.EntityExecuting -= ExporterOnEntityExecuting;

        permissionsExporter.EntryExecuted -= ExporterOnEntryExecuted;
        permissionsExporter.EntryExecuting -= ExporterOnEntryExecuting;
      }

      // The user exporter receives false and DefaultPassword as constructor arguments.
      await using var userExporter = new UserExporter(connectionString, OrgDatabase, false, DefaultPassword);

      try
      {
        userExporter.EntityExecuted += ExporterOnEntityExecuted;
        userExporter.EntityExecuting += ExporterOnEntityExecuting;

        userExporter.EntryExecuted += ExporterOnEntryExecuted;
        userExporter.EntryExecuting += ExporterOnEntryExecuting;

        userExporter.NotifyProgress += ExporterOnNotifyProgress;
        // Only the user exporter's messages in this step go through the warning counter.
        userExporter.UserMessage += ExporterOnUserMessage;

        OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingUsers);
        await userExporter.ExecuteAsync(isVerbose);
        OnProgressControl(ProgressControlAction.Stop, "");

        OnProgressControl(ProgressControlAction.Start, CoreResources.Header_AssigningPermissions);
        // Runs only after the user export has completed without throwing.
        await userExporter.AssignPermissionsAsync();
        OnProgressControl(ProgressControlAction.Stop, "");

        OnUserMessage("", UserMessageSeverity.Info);
      }
      finally
      {
        userExporter.UserMessage -= ExporterOnUserMessage;

        userExporter.EntityExecuted -= ExporterOnEntityExecuted;
        userExporter.EntityExecuting -= ExporterOnEntityExecuting;

        userExporter.EntryExecuted -= ExporterOnEntryExecuted;
        userExporter.EntryExecuting -= ExporterOnEntryExecuting;

        userExporter.NotifyProgress -= ExporterOnNotifyProgress;
      }

      GC.Collect();
      // Blocks until the finalizers queued by the collection above have run, before the step
      // returns.
      GC.WaitForPendingFinalizers();

      OnUserMessage("", UserMessageSeverity.Info);
    }

    /// <summary>
    /// Copies the default tenant settings and the user id into the exporter when it is built.
    /// Changing these properties later does not affect a running export.
    /// </summary>
    private async Task ExportTenantsAsync(bool isVerbose)
    {
      OnUserMessage("", UserMessageSeverity.Info);
      OnUserMessage(Resources.Text_SynchronizingTenants, UserMessageSeverity.Info);
      OnUserMessage("", UserMessageSeverity.Info);

      await using (var tenantExporter = new TenantExporter(ComponentFactory.GetService<IMetadataContext>().ConnectionString, OrgDatabase)
      {
        DefaultTenantName = DefaultTenantName,
        DefaultTenantObjectId = DefaultTenantObjectId,
        HasValidDefaultTenant = HasValidDefaultTenant,
        MasterTenantProperty = MasterTenantProperty,
        UserObjectId = CurrentUserObjectId
      })
      {
        try
        {
          tenantExporter.EntityExecuted += ExporterOnEntityExecuted;
          tenantExporter.EntityExecuting += ExporterOnEntityExecuting;

          tenantExporter.EntryExecuted += ExporterOnEntryExecuted;
          tenantExporter.EntryExecuting += ExporterOnEntryExecuting;

          tenantExporter.NotifyProgress += ExporterOnNotifyProgress;

          OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingTenants);
          await tenantExporter.ExecuteAsync(isVerbose);
        }
        finally
        {
          OnProgressControl(ProgressControlAction.Stop, "");
          tenantExporter.EntityExecuted -= ExporterOnEntityExecuted;
          tenantExporter.EntityExecuting -= ExporterOnEntityExecuting;

          tenantExporter.EntryExecuted -= ExporterOnEntryExecuted;
          tenantExporter.EntryExecuting -= ExporterOnEntryExecuting;
        }
      }

      GC.Collect();

      OnUserMessage("", UserMessageSeverity.Info);
    }

    /// <summary>
    /// Starts without a blank line or heading message; only the progress header marks the beginning
    /// of this step.
    /// </summary>
    private async Task ExportPersistedVariablesAsync(bool isVerbose)
    {
      await using var exporter = new PersistedVariablesExporter(ComponentFactory.GetService<IMetadataContext>().ConnectionString, OrgDatabase)
      {
        UserObjectId = CurrentUserObjectId
      };
      try
      {
        exporter.EntityExecuted += ExporterOnEntityExecuted;
        exporter.EntityExecuting += ExporterOnEntityExecuting;

        exporter.EntryExecuted += ExporterOnEntryExecuted;
        exporter.EntryExecuting += ExporterOnEntryExecuting;

        exporter.NotifyProgress += ExporterOnNotifyProgress;

        OnProgressControl(ProgressControlAction.Start, CoreResources.Header_ExportingPersVars);
        await exporter.ExecuteAsync(isVerbose);
      }
      finally
      {
        OnProgressControl(ProgressControlAction.Stop, "");
        exporter.EntityExecuted -= ExporterOnEntityExecuted;
        exporter.EntityExecuting -= ExporterOnEntityExecuting;

        exporter.EntryExecuted -= ExporterOnEntryExecuted;
        exporter.EntryExecuting -= ExporterOnEntryExecuting;

        exporter.NotifyProgress -= ExporterOnNotifyProgress;
      }
    }

    #endregion


    #region Custom Methods

    /// <summary>
    /// Switches on the element type's simple name, without its namespace. Several types choose a
    /// singular text when the count is 1. For example, ITenants with Count 1 shows
    /// Text_ExportedOneTenant, while Count 5 formats Text_ExportedTenants1 with 5. Unknown types
    /// fall through to a generic message holding the count and the type name.
    /// </summary>
    private void ExporterOnEntityExecuted(object sender, ExportEventArgs args)
    {
      switch (args.Type.Name)
      {
        case "IBinaryObjects":
          OnUserMessage(args.Count == 1 ? Resources.Text_ExportedBinaryObjectsSingle : string.Format(Resources.Text_ExportedBinaryObjects1, args.Count));
          break;

        case "IDataProperties":
          OnUserMessage(string.Format(Resources.Text_ExportedProperties1, args.Count));
          break;

        case "IFieldDescriptors":
          OnUserMessage(string.Format(Resources.Text_ExportingFields1, args.Count));
          break;

        case "IIndexDescriptors":
          OnUserMessage(string.Format(Resources.Text_ExportedIndexesForTable2, args.Count, args.Name));
          break;

        case "ILicenses":
          // Licenses send two messages, the count and then a message that the license step has
          // finished.
          OnUserMessage(args.Count == 1 ? Resources.Text_LicenseExportedSingle : string.Format(Resources.Text_LicensesExported1, args.Count));
          OnUserMessage(Resources.Text_ExportLicensesFinished);
          break;

        case "IPermissions":
          OnUserMessage(args.Count == 1 ? Resources.Text_ExportedPermissionsSingle : string.Format(Resources.Text_ExportedPermissions1, args.Count));
          break;

        case "IRelationDescriptors":
          OnUserMessage(string.Format(Resources.Text_ExportedRelations1, args.Count));
          break;

        case "ISumExpressions":
          OnUserMessage(string.Format(Resources.Text_ExportedSumExpressions1, args.Count));
          break;

        case "ITableDescriptors":
          OnUserMessage(string.Format(Resources.Text_ExportedTables1, args.Count));
          break;

        case "ITenants":
          OnUserMessage(args.Count == 1 ? Resources.Text_ExportedOneTenant : string.Format(Resources.Text_ExportedTenants1, args.Count));
          break;

        case "IUserMarkExpressions":
          OnUserMessage(string.Format(Resources.Text_ExportedUserMarkExpressions1, args.Count));
          break;

        case "IUserMarks":
          OnUserMessage(string.Format(Resources.Text_ExportedUserMarks1, args.Count));
          break;

        case "IUsers":
          OnUserMessage(string.Format(Resources.Text_ExportedUsers1, args.Count));
          break;

        case "IUserPermissions":
          // The count is ignored for this type.
          OnUserMessage(Resources.Text_AssignedPermissions);
          break;

        case "PermissionsMap":
          OnUserMessage(args.Count == 1 ? Resources.Text_AssignedSubPermissionsSingle : string.Format(Resources.Text_AssignedSubPermissions1, args.Count));
          break;

        default:
          OnUserMessage(string.Format(Resources.Text_ExportedElementsOfType2, args.Count, args.Type.Name));
          break;
      }
    }

    /// <summary>
    /// Has no default branch, so a type that is not listed produces no message.
    /// </summary>
    private void ExporterOnEntityExecuting(object sender, ExportEventArgs args)
    {
      switch (args.Type.Name)
      {
        case "IBinaryObjects":
          OnUserMessage(Resources.Text_ExportingBinaryObjects);
          break;

        case "IDataProperties":
          OnUserMessage(args.Count == 1 ? Resources.Text_ExportingPropertiesSingle : string.Format(Resources.Text_ExportingProperties1, args.Count));
          break;

        case "IFieldDescriptors":
          OnUserMessage(string.Format(Resources.Text_ExportingFields1, args.Count));
          break;

        case "IIndexDescriptors":
          OnUserMessage(string.Format(Resources.Test_ExportingIndexesForTable2, args.Count, args.Name));
          break;

        case "ILicenses":
          OnUserMessage(Resources.Text_SynchronizingLicenses);
          break;

        case "IPermissions":
          OnUserMessage(string.Format(Resources.Text_ExportingPermissions1, args.Count));
          break;

        case "IRelationDescriptors":
          OnUserMessage(string.Format(Resources.Text_ExportingRelations1, args.Count));
          break;

        case "ISumExpressions":
          OnUserMessage(string.Format(Resources.Text_ExportingSumExpressions1, args.Count));
          break;

        case "ITableDescriptors":
          OnUserMessage(string.Format(Resources.Text_ExportingTables1, args.Count));
          break;

        case "ITenants":
          OnUserMessage(args.Count == 1 ? Resources.Text_ExportingOneTenant : string.Format(Resources.Text_ExportingTenants1, args.Count));
          break;

        case "IUserMarkExpressions":
          OnUserMessage(string.Format(Resources.Text_ExportingUserMarkExpressions1, args.Count));
          break;

        case "IUserMarks":
          OnUserMessage(string.Format(Resources.Text_ExportingUserMarks1, args.Count));
          break;

        case "IUserPermissions":
          OnUserMessage(Resources.Text_AssignedPermissions);
          break;

        case "IUsers":
          OnUserMessage(string.Format(Resources.Text_ExportingUsers1, args.Count));
          break;
      }
    }

    /// <summary>
    /// Per-item messages use args.Name. IUserMark also passes args.Count, and a type that is not
    /// listed stays silent.
    /// </summary>
    private void ExporterOnEntryExecuted(object sender, ExportEventArgs args)
    {
      switch (args.Type.Name)
      {
        case "IBinaryObject":
          OnUserMessage(string.Format(Resources.Text_ExportedBinaryObject1, args.Name));
          break;

        case "ICustomFunction":
          OnUserMessage(string.Format(Resources.Text_ExportedCustomFunction1, args.Name));
          break;

        case "IDataProperty":
          OnUserMessage(string.Format(Resources.Text_ExportedProperty1, args.Name));
          break;

        case "IPermission2":
          OnUserMessage(string.Format(Resources.Text_ExportedPermission1, args.Name));
          break;

        case "ITableDescriptor":
          OnUserMessage(string.Format(Resources.Text_ExportedTable1, args.Name));
          break;

        case "ITenant":
          OnUserMessage(string.Format(Resources.Text_ExportedTenant1, args.Name));
          break;

        case "IUser":
          OnUserMessage(string.Format(Resources.Text_ExportedUser1, args.Name));
          break;

        case "IUserMark":
          OnUserMessage(string.Format(Resources.Text_ExportedUserMarkWithEntries2, args.Name, args.Count));
          break;
      }
    }

    /// <summary>
    /// Per-item messages for the start of an item. Like ExporterOnEntryExecuted, it ignores any
    /// type that is not listed.
    /// </summary>
    private void ExporterOnEntryExecuting(object sender, ExportEventArgs args)
    {
      switch (args.Type.Name)
      {
        case "IBinaryObject":
          OnUserMessage(string.Format(Resources.Text_ExportingBinaryObject1, args.Name));
          break;

        case "IDataProperty":
          OnUserMessage(string.Format(Resources.Text_ExportingProperty1, args.Name));
          break;

        case "IPermission2":
          OnUserMessage(string.Format(Resources.Text_ExportingPermission1, args.Name));
          break;

        case "PermissionsMap":
          OnUserMessage(string.Format(Resources.Text_MappingPermission1, args.Name));
          break;

        case "ITableDescriptor":
          OnUserMessage(string.Format(Resources.Text_ExportingTable1, args.Name));
          break;

        case "ITenant":
          OnUserMessage(string.Format(Resources.Text_ExportingTenant1, args.Name));
          break;

        case "IUser":
          OnUserMessage(string.Format(Resources.Text_ExportingUser1, args.Name));
          break;

        case "IUserMark":
          OnUserMessage(string.Format(Resources.Text_ExportingUserMark1, args.Name, args.Count));
          break;

        case "IUserPermissions":
          OnUserMessage(string.Format(Resources.Text_MappingUserPermission1, args.Name));
          break;

        case "IPersistedVariable":
          OnUserMessage(string.Format(Resources.Text_ExportingPersistedVariable1, args.Name));
          break;
      }
    }
    
    /// <summary>
    /// Passes the exporter's progress unchanged to this controller's own progress event.
    /// </summary>
    private void ExporterOnNotifyProgress(object sender, ProgressEventArgs args)
    {
      OnNotifyProgress(args);
    }

    private void ExporterOnNotifySubProgress(object sender, ProgressEventArgs args)
    {
      OnNotifySubProgress(args);
    }

    /// <summary>
    /// Reacts only to IPermissions and ignores every other type.
    /// </summary>
    private void PermissionAssignmentOnEntityExecuted(object sender, ExportEventArgs args)
    {
      if (args.Type.Name == "IPermissions")
      {
        OnUserMessage(string.Format(Resources.Text_PermissionsAssigned1, args.Count));
      }
    }

    private void PermissionAssignmentOnEntityExecuting(object sender, ExportEventArgs args)
    {
      if (args.Type.Name == "IPermissions")
      {
        OnUserMessage(Resources.Text_AssigningDatabasePermissions);
      }
    }

    /// <summary>
    /// args.Count chooses the text: 0 means read access and any other value means write access. For
    /// example, Count 1 gives the write text.
    /// </summary>
    private void PermissionAssignmentOnEntryExecuted(object sender, ExportEventArgs args)
    {
      if (args.Type.Name == "IPermission2")
      {
        OnUserMessage(args.Count == 0
          ? string.Format(Resources.Text_PermissionAssignedToRead1, args.Name)
          : string.Format(Resources.Text_PermissionAssignedToWrite1, args.Name));
      }
    }

    private void PermissionAssignmentOnEntryExecuting(object sender, ExportEventArgs args)
    {
      if (args.Type.Name == "IPermission2")
      {
        OnUserMessage(args.Count == 0
          ? string.Format(Resources.Text_PermissionAssigningToRead1, args.Name)
          : string.Format(Resources.Text_PermissionAssigningToWrite1, args.Name));
      }
    }

    /// <summary>
    /// Counts and buffers a message of Warning severity or higher, then forwards every message with
    /// its original sender, whatever its severity.
    /// </summary>
    private void ExporterOnUserMessage(object sender, UserMessageEventArgs args)
    {
      if (args.Severity >= UserMessageSeverity.Warning)
      {
        _warnings.AppendLine(args.Message);
        _countWarnings++;
      }

      OnUserMessage(sender, args);
    }

    /// <summary>
    /// Opening failures are not caught here and go on to RunAsync's general catch.
    /// </summary>
    private void OpenOrgDatabase()
    {
      if (OrgDatabase != null)
      {
        // Datenbank bereits offen
        OnUserMessage(Resources.Text_OrgDbOpenAllready, UserMessageSeverity.Info);
        return;
      }

      OnUserMessage(Resources.Text_OrgDbOpenSource, UserMessageSeverity.Info);
      // The setter finds no previous database here, so nothing is closed first.
      OrgDatabase = new DatabaseClass();

      // Opens the database with the three option flags combined.
      OrgDatabase.Open(DatabasePath, UserName, Password, OrgDbOpenEnum.orgDbOpenFastLoad | OrgDbOpenEnum.orgDbOpenNoWarn | OrgDbOpenEnum.orgDbOpenUpgradeMigrateODBX);

      OnUserMessage(Resources.Text_Path + ": " + DatabasePath);
      OnUserMessage(Resources.Text_Username + ": " + UserName);
      OnUserMessage("", UserMessageSeverity.Info);
    }

    /// <summary>
    /// The first message shows HResult as eight hex digits, for example 5 becomes 00000005. The
    /// last message shows the same value in decimal.
    /// </summary>
    private void OnErrorMessage(Exception ex)
    {
      OnUserMessage($"{Resources.Text_Error} {ex.HResult:x8}", UserMessageSeverity.Error);
      OnUserMessage(Resources.Text_ErrorDescription + ": " + ex.Message, UserMessageSeverity.Error);
      OnUserMessage($"{Resources.Text_ErrorMessage}: {ex.HResult}");
    }

    /// <summary>
    /// Does nothing when no database is assigned. Otherwise it closes the database and releases it
    /// if it is a COM object, and then clears the field.
    /// </summary>
    public void CloseDatabase()
    {
      if (OrgDatabase == null)
      {
        return;
      }

      OrgDatabase.Close();
      OrgDatabase.ReleaseIfComObject(false);
      // Sets the field directly. Assigning null to OrgDatabase would call CloseDatabase again
      // while the field is still set, and so recurse without end.
      _database = null;
    }

    /// <summary>
    /// Public and null-checked for both the database and the protocol, so calling it again leaves
    /// those two as they are. Warnings are shown before the protocol is closed.
    /// </summary>
    public void CleanupExport()
    {
      ShowWarnings();
      CloseDatabase();
      _protocol?.Close();
      _protocol = null;
    }

    /// <summary>
    /// A failed Init, including a null DatabasePath, is logged and swallowed. The export goes on
    /// with _protocol set, so CleanupExport still calls Close on it.
    /// </summary>
    private void StartProtocoll()
    {
      _protocol = new ProtocolWriter();

      try
      {
        _protocol.Init(this, Directory.GetParent(DatabasePath));
      }
      catch (Exception e)
      {
        _logger.Error(e, $"FAILED initializing the protocol file");
      }
    }

    /// <summary>
    /// Shows nothing when no warning was counted. Otherwise it shows a blank line, a count message
    /// (a singular text for exactly 1) and then the whole buffer.
    /// </summary>
    private void ShowWarnings()
    {
      // warnungen
      if (_countWarnings == 0)
      {
        return;
      }

      OnUserMessage("", UserMessageSeverity.Info);

      OnUserMessage(_countWarnings == 1
        ? Resources.Text_WarningOccured
        : string.Format(Resources.Text_WarningsOccured1, _countWarnings));

      OnUserMessage(_warnings.ToString());
    }

    protected override void Dispose(bool disposing)
    {
      // The base class is disposed on every call, and only the flag below is guarded.
      base.Dispose(disposing);

      if (_isDisposed)
      {
        return;
      }

      _isDisposed = true;
    }

    #endregion
  }
}
