/*
 * WPF view model for a wizard that tests a login to a .odb database and a connection to a target
 * SQL Server, then runs up to four export jobs: metadata, design metadata, documents, and the SQL
 * structure export through Engine70. Option toggles are dependency properties whose change
 * callbacks save them to Settings.Default or AppSettings and re-check the commands, and
 * GetMetadataExportOptions and GetDocumentsExportOptions combine them into flag sets.
 * InitializeAndRunAsync copies the values it needs from dispatcher-bound properties, then runs the
 * jobs in a fixed order inside one background task. Export objects report through events: progress
 * is moved onto the dispatcher, and log text goes into a queue that a 300 ms timer moves into
 * LogMessages. Setup is the entry point and takes either command-line arguments or a prepared
 * engine.
 */
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Common.Contracts.Messaging;
using braraVio.Common.Data;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Security;
using braraVio.Common.Windows.ComponentModel;
using braraVio.Common.Windows.Input;
using braraVio.Common.Windows.Interactivity.InteractionRequest;
using braraVio.Core.Interop;
using braraVio.Core.MetadataExport.ComponentModel;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;
using braraVio.Security.Contracts;
using braraVio.Security.Shared;
using braraVio.Security.Shared.ComponentModel;
using braraVio.SqlExport.Engine;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Controllers;
using braraVio.SqlExport.Engine.Diagnostics;
using braraVio.SqlExport.Engine.Model;
using braraVio.SqlExport.Gui.ComponentModel;
using braraVio.SqlExport.Gui.Controls;
using braraVio.SqlExport.Gui.Properties;
using Microsoft.Win32;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Entity;
using System.Data.Sql;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using Autofac;
using log4net;
using TB.ComponentModel;
using DbTenant = braraVio.Interop.DbServer.Tenant;
using DbTenants = braraVio.Interop.DbServer.Tenants;
using MetadataTenant = braraVio.Metadata.Entity.Tenant;

namespace braraVio.SqlExport.Gui.ViewModels
{
  // The COM class braraVio.SqlExport.Gui.Application would hide WPF's Application here.
  using Application = System.Windows.Application;

  public class MainViewModel : ViewModelBase
  {
    private static readonly ILog _logger = LoggerExtensions.Logger(typeof (MainViewModel));
    /// <summary>
    /// Int flag that is read and written only through Interlocked in IsSetupDone, where 1 means
    /// Setup has run; Interlocked.Exchange and CompareExchange have no bool overload, so an int is
    /// used.
    /// </summary>
    private int _isSetupDone;
    /// <summary>
    /// Drives LogMessagesTimer_Callback; the callback switches the timer to single ticks and
    /// re-arms it at the end of each pass, so the next pass is scheduled only after the previous
    /// one finished.
    /// </summary>
    private readonly Timer _messageTimer;
    /// <summary>
    /// Child lifetime scope created on first use through Scope; it resolves the IMetadataFacade and
    /// IUser instances used by the exports.
    /// </summary>
    private ILifetimeScope _scope;
    /// <summary>
    /// Cancelled by Execute_CloseCommand; its token goes to the export Task.Run calls and to the
    /// dispatcher call that drains the log queue.
    /// </summary>
    private readonly CancellationTokenSource _cancelationSource;
    /// <summary>
    /// Copy of the source's token, taken at each timer pass and checked inside the dispatcher
    /// callback so that appending stops once closing has begun.
    /// </summary>
    private CancellationToken _messageCancelationToken;
    /// <summary>
    /// Set after the first full SQL Server enumeration, so EnumerateServers returns the cached list
    /// unless forceClear is passed.
    /// </summary>
    private bool _isServersInitialized;
    /// <summary>
    /// When true, EnumerateServers returns null and does not search for servers.
    /// </summary>
    private readonly bool _executedFromDatabase;
    /// <summary>
    /// Lock object for _messageBuilder, taken by LogMessages, ExportComplete and ClearLogMessages.
    /// </summary>
    private readonly object _messageGuard = new object();

    /// <summary>
    /// The initial value is read from per-user AppSettings under SettingsNamespace once, when the
    /// type's static fields initialize, so every instance starts from the same default. WPF runs
    /// the callback only when the value actually changes. The callback copies the new value onto
    /// the layout-font, layout-frame, workspace-group and workspace toggles, then saves it.
    /// ExportUserMacros and ExportVbaModules are not part of this cascade.
    /// </summary>
    public static readonly DependencyProperty ExportDesignMetadataProperty = DependencyProperty.Register(nameof (ExportDesignMetadata), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportDesignMetadata), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel) || !(args.NewValue is bool newValue))
        return;
      mainViewModel.ExportLayoutFonts = newValue;
      mainViewModel.ExportLayoutFrames = newValue;
      mainViewModel.ExportWorkspaceGroups = newValue;
      mainViewModel.ExportWorkspaces = newValue;
      mainViewModel.ExportDesignMetadata = newValue;
      // Written under the same key and namespace that the default is read from, and saved at once
      // rather than when the application closes.
      AppSettings.Instance.SetValue("ExportDesignMetadata", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    /// <summary>
    /// These six design toggles start false and do not save themselves; they change through direct
    /// assignment, through ParseMySettings or, for four of them, through the ExportDesignMetadata
    /// cascade.
    /// </summary>
    public static readonly DependencyProperty ExportLayoutFontsProperty = DependencyProperty.Register(nameof (ExportLayoutFonts), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false));
    public static readonly DependencyProperty ExportLayoutFramesProperty = DependencyProperty.Register(nameof (ExportLayoutFrames), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false));
    public static readonly DependencyProperty ExportUserMacrosProperty = DependencyProperty.Register(nameof (ExportUserMacros), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false));
    public static readonly DependencyProperty ExportVbaModulesProperty = DependencyProperty.Register(nameof (ExportVbaModules), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false));
    public static readonly DependencyProperty ExportWorkspaceGroupsProperty = DependencyProperty.Register(nameof (ExportWorkspaceGroups), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false));
    public static readonly DependencyProperty ExportWorkspacesProperty = DependencyProperty.Register(nameof (ExportWorkspaces), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false));

    public bool ExportDesignMetadata
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportDesignMetadataProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportDesignMetadataProperty, value);
    }

    public bool ExportLayoutFonts
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportLayoutFontsProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportLayoutFontsProperty, value);
    }

    public bool ExportLayoutFrames
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportLayoutFramesProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportLayoutFramesProperty, value);
    }

    public bool ExportUserMacros
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportUserMacrosProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportUserMacrosProperty, value);
    }

    public bool ExportVbaModules
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportVbaModulesProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportVbaModulesProperty, value);
    }

    public bool ExportWorkspaceGroups
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportWorkspaceGroupsProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportWorkspaceGroupsProperty, value);
    }

    public bool ExportWorkspaces
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportWorkspacesProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportWorkspacesProperty, value);
    }

    /// <summary>
    /// Runs the design-data export against a facade that the caller has already initialized and
    /// logged in, and passes it the .odb and .odbx paths and the login. The SecureString password
    /// is turned into plain text through the Password getter of NetworkCredential.
    /// </summary>
    private async Task ExecuteDesignMetadataExportAsync(
      MetadataExportOptions metadataExportOptions,
      IMetadataFacade facade)
    {
      using (DesignDataExport designDataExport = new DesignDataExport(metadataExportOptions))
      {
        designDataExport.SourceDatabasePath = this.OrgDbPath;
        designDataExport.OdbxFilePath = this.OdbxFilePath;
        designDataExport.Password = new NetworkCredential(string.Empty, this.Password).Password;
        designDataExport.UserName = this.UserName;
        // Handlers are attached before RunAsync so that no message or progress step raised early
        // in the run is lost.
        designDataExport.UserMessage += this.Export_LogMessage;
        designDataExport.ProgressControl += this.Export_OnProgressControl;
        designDataExport.NotifyProgress += this.Export_OnNotifyProgress;
        designDataExport.SubProgressControl += this.Export_OnSubProgressControl;
        designDataExport.NotifySubProgress += this.Export_OnNotifySubProgress;
        try
        {
          await designDataExport.RunAsync(facade);
        }
        finally
        {
          // Detached in finally, in reverse order, so the view model's handlers are removed even
          // when RunAsync throws.
          designDataExport.NotifySubProgress -= this.Export_OnNotifySubProgress;
          designDataExport.SubProgressControl -= this.Export_OnSubProgressControl;
          designDataExport.NotifyProgress -= this.Export_OnNotifyProgress;
          designDataExport.ProgressControl -= this.Export_OnProgressControl;
          designDataExport.UserMessage -= this.Export_LogMessage;
        }
      }
    }

    /// <summary>
    /// The default is whether the CreateIndex bit is set in Settings.Default.MySettings, read once
    /// at type initialization; for example, a stored mask that contains that bit starts the box
    /// checked. On change, the callback rebuilds the whole MySettings mask from both option sets
    /// instead of flipping one bit, so the current state of every other toggle is saved as well.
    /// </summary>
    public static readonly DependencyProperty CreateIndexesProperty = DependencyProperty.Register(nameof (CreateIndexes), typeof (bool), typeof (MainViewModel), new PropertyMetadata((Settings.Default.MySettings & (int) MetadataExportOptions.CreateIndex) == (int) MetadataExportOptions.CreateIndex, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel))
        return;
      Settings.Default.MySettings = (int) (mainViewModel.GetMetadataExportOptions() | mainViewModel.GetDocumentsExportOptions());
      Settings.Default.Save();
    }));
    public bool CreateIndexes
    {
      get => (bool) this.GetValue(MainViewModel.CreateIndexesProperty);
      set => this.SetValue(MainViewModel.CreateIndexesProperty, value);
    }

    /// <summary>
    /// Same pattern as CreateIndexes, for the CreateThumbnails bit of MySettings.
    /// </summary>
    public static readonly DependencyProperty CreateThumbnailsProperty = DependencyProperty.Register(nameof (CreateThumbnails), typeof (bool), typeof (MainViewModel), new PropertyMetadata((Settings.Default.MySettings & (int) MetadataExportOptions.CreateThumbnails) == (int) MetadataExportOptions.CreateThumbnails, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel))
        return;
      Settings.Default.MySettings = (int) (mainViewModel.GetMetadataExportOptions() | mainViewModel.GetDocumentsExportOptions());
      Settings.Default.Save();
    }));
    public bool CreateThumbnails
    {
      get => (bool) this.GetValue(MainViewModel.CreateThumbnailsProperty);
      set => this.SetValue(MainViewModel.CreateThumbnailsProperty, value);
    }

    /// <summary>
    /// Batch size handed to ScriptedDocumentsExport. ExecuteDocumentsExportAsync reads it on the
    /// dispatcher thread. It is not saved.
    /// </summary>
    public static readonly DependencyProperty DocumentsPerCallProperty = DependencyProperty.Register(nameof (DocumentsPerCall), typeof (int), typeof (MainViewModel), new PropertyMetadata(100));
    public int DocumentsPerCall
    {
      get => (int) this.GetValue(MainViewModel.DocumentsPerCallProperty);
      set => this.SetValue(MainViewModel.DocumentsPerCallProperty, value);
    }

    /// <summary>
    /// Text typed for a single document id. Only text that parses as a GUID updates
    /// ExportDocumentObjectId and re-checks ExportDocumentCommand; for example, "abc" or null
    /// leaves the earlier id and the command state unchanged.
    /// </summary>
    public static readonly DependencyProperty ExportDocumentProperty = DependencyProperty.Register(nameof (ExportDocument), typeof (string), typeof (MainViewModel), new PropertyMetadata(null, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel) || !(args.NewValue is string s))
        return;
      Guid result;
      if (!Guid.TryParse(s, out result))
        return;
      mainViewModel.ExportDocumentObjectId = result;
      (mainViewModel.ExportDocumentCommand as AsyncCommand)?.OnCanExecuteChanged();
    }));
    public string ExportDocument
    {
      get => (string) this.GetValue(MainViewModel.ExportDocumentProperty);
      set => this.SetValue(MainViewModel.ExportDocumentProperty, value);
    }

    /// <summary>
    /// The default comes from Settings.Default.ExportDocuments, and each change is written back and
    /// saved at once.
    /// </summary>
    public static readonly DependencyProperty ExportDocumentsProperty = DependencyProperty.Register(nameof (ExportDocuments), typeof (bool), typeof (MainViewModel), new PropertyMetadata(Settings.Default.ExportDocuments, (sender, args) =>
    {
      (((MainViewModel) sender)?.RunCommand as RelayCommand)?.OnCanExecuteChanged();
      Settings.Default.ExportDocuments = args.NewValue.To<bool>();
      Settings.Default.Save();
    }));
    public bool ExportDocuments
    {
      get => (bool) this.GetValue(MainViewModel.ExportDocumentsProperty);
      set => this.SetValue(MainViewModel.ExportDocumentsProperty, value);
    }

    /// <summary>
    /// Id of the document for ExportDocumentCommand; Guid.Empty keeps that command disabled. As a
    /// plain property it can be read from the export task.
    /// </summary>
    public Guid ExportDocumentObjectId { get; set; }

    /// <summary>
    /// Starts true whatever value was stored; each change is still written to
    /// Settings.Default.IsFastExport. It also sets the IsFastExport flag in the documents option
    /// set.
    /// </summary>
    public static readonly DependencyProperty IsFastExportProperty = DependencyProperty.Register(nameof (IsFastExport), typeof (bool), typeof (MainViewModel), new PropertyMetadata(true, (sender, args) =>
    {
      (((MainViewModel) sender)?.RunCommand as RelayCommand)?.OnCanExecuteChanged();
      Settings.Default.IsFastExport = args.NewValue.To<bool>();
      Settings.Default.Save();
    }));
    public bool IsFastExport
    {
      get => (bool) this.GetValue(MainViewModel.IsFastExportProperty);
      set => this.SetValue(MainViewModel.IsFastExportProperty, value);
    }

    /// <summary>
    /// Same MySettings pattern as CreateIndexes, for the KeepTempFolder bit.
    /// </summary>
    public static readonly DependencyProperty KeepTempFolderProperty = DependencyProperty.Register(nameof (KeepTempFolder), typeof (bool), typeof (MainViewModel), new PropertyMetadata((Settings.Default.MySettings & (int) MetadataExportOptions.KeepTempFolder) == (int) MetadataExportOptions.KeepTempFolder, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel))
        return;
      Settings.Default.MySettings = (int) (mainViewModel.GetMetadataExportOptions() | mainViewModel.GetDocumentsExportOptions());
      Settings.Default.Save();
    }));
    public bool KeepTempFolder
    {
      get => (bool) this.GetValue(MainViewModel.KeepTempFolderProperty);
      set => this.SetValue(MainViewModel.KeepTempFolderProperty, value);
    }

    /// <summary>
    /// Same MySettings pattern as CreateIndexes, for the KeepTempFiles bit.
    /// </summary>
    public static readonly DependencyProperty KeepTempFilesProperty = DependencyProperty.Register(nameof (KeepTempFiles), typeof (bool), typeof (MainViewModel), new PropertyMetadata((Settings.Default.MySettings & (int) MetadataExportOptions.KeepTempFiles) == (int) MetadataExportOptions.KeepTempFiles, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel))
        return;
      Settings.Default.MySettings = (int) (mainViewModel.GetMetadataExportOptions() | mainViewModel.GetDocumentsExportOptions());
      Settings.Default.Save();
    }));
    public bool KeepTempFiles
    {
      get => (bool) this.GetValue(MainViewModel.KeepTempFilesProperty);
      set => this.SetValue(MainViewModel.KeepTempFilesProperty, value);
    }

    /// <summary>
    /// Same MySettings pattern as CreateIndexes, for the ReCreateIndex bit.
    /// </summary>
    public static readonly DependencyProperty ReCreateIndexesProperty = DependencyProperty.Register(nameof (ReCreateIndexes), typeof (bool), typeof (MainViewModel), new PropertyMetadata((Settings.Default.MySettings & (int) MetadataExportOptions.ReCreateIndex) == (int) MetadataExportOptions.ReCreateIndex, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel))
        return;
      Settings.Default.MySettings = (int) (mainViewModel.GetMetadataExportOptions() | mainViewModel.GetDocumentsExportOptions());
      Settings.Default.Save();
    }));
    public bool ReCreateIndexes
    {
      get => (bool) this.GetValue(MainViewModel.ReCreateIndexesProperty);
      set => this.SetValue(MainViewModel.ReCreateIndexesProperty, value);
    }

    /// <summary>
    /// Same MySettings pattern as CreateIndexes, for the ReCreateThumbnails bit.
    /// </summary>
    public static readonly DependencyProperty ReCreateThumbnailsProperty = DependencyProperty.Register(nameof (ReCreateThumbnails), typeof (bool), typeof (MainViewModel), new PropertyMetadata((Settings.Default.MySettings & (int) MetadataExportOptions.ReCreateThumbnails) == (int) MetadataExportOptions.ReCreateThumbnails, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel))
        return;
      Settings.Default.MySettings = (int) (mainViewModel.GetMetadataExportOptions() | mainViewModel.GetDocumentsExportOptions());
      Settings.Default.Save();
    }));
    public bool ReCreateThumbnails
    {
      get => (bool) this.GetValue(MainViewModel.ReCreateThumbnailsProperty);
      set => this.SetValue(MainViewModel.ReCreateThumbnailsProperty, value);
    }

    /// <summary>
    /// AsyncCommand set up in the constructor; it exports the single document named by
    /// ExportDocumentObjectId.
    /// </summary>
    public ICommand ExportDocumentCommand { get; }

    /// <summary>
    /// Requires document export to be on and a parsed, non-empty id. For example, with
    /// ExportDocuments on but no valid GUID entered yet, the id is Guid.Empty and the command stays
    /// disabled. The ExportDocument callback re-checks this after each new id.
    /// </summary>
    private bool CanExecuteExportDocumentCommand(object args)
    {
      return this.ExportDocuments && this.ExportDocumentObjectId != Guid.Empty;
    }

    /// <summary>
    /// Called from the background export task. DocumentsPerCall and the option toggles are
    /// dependency properties, which can only be read on the dispatcher thread, so they are read
    /// inside Dispatcher.Invoke. The facade must already be logged in, because the ObjectId of its
    /// current user is passed to the export.
    /// </summary>
    private async Task ExecuteDocumentsExportAsync(
      MetadataExportOptions documentsExportOptions,
      IMetadataFacade facade,
      Guid? documentObjectId = null)
    {
      // This initial value is overwritten by the synchronous Invoke below before it is used.
      int documentsPerCall = 10;
      Dispatcher.Invoke(() =>
      {
        documentsPerCall = this.DocumentsPerCall;
        Settings.Default.MySettings = (int) (this.GetMetadataExportOptions() | this.GetDocumentsExportOptions());
        Settings.Default.Save();
      });
      // The getter of TargetSqlConnectionString moves onto the dispatcher itself, so it can be
      // read here from the worker thread; UserName and Password are plain fields.
      await using (ScriptedDocumentsExport documentsExport = new ScriptedDocumentsExport(documentsExportOptions)
      {
        DatabasePath = this.OrgDbPath,
        ConnectionString = this.TargetSqlConnectionString,
        DocumentsPerCall = documentsPerCall,
        UserObjectId = facade.SecurityContext.CurrentUser.ObjectId,
        Password = new NetworkCredential(string.Empty, this.Password).Password,
        UserName = this.UserName
      })
      {
        documentsExport.UserMessage += this.Export_LogMessage;
        documentsExport.ProgressControl += this.Export_OnProgressControl;
        documentsExport.NotifyProgress += this.Export_OnNotifyProgress;
        documentsExport.SubProgressControl += this.Export_OnSubProgressControl;
        documentsExport.NotifySubProgress += this.Export_OnNotifySubProgress;
        try
        {
          await documentsExport.RunAsync(facade);
        }
        finally
        {
          documentsExport.NotifySubProgress -= this.Export_OnNotifySubProgress;
          documentsExport.SubProgressControl -= this.Export_OnSubProgressControl;
          documentsExport.NotifyProgress -= this.Export_OnNotifyProgress;
          documentsExport.ProgressControl -= this.Export_OnProgressControl;
          documentsExport.UserMessage -= this.Export_LogMessage;
        }
      }
    }

    /// <summary>
    /// Body of ExportDocumentCommand; the command argument is ignored.
    /// </summary>
    private async Task ExecuteSelectDocumentCommandAsync(object args)
    {
      await this.InitializeAndExportSingleDocumentAsync(this.ExportDocumentObjectId);
    }

    /// <summary>
    /// Combines the document toggles into one flag set; for example, CreateIndexes and IsFastExport
    /// checked gives CreateIndex | IsFastExport. The result is ORed with GetMetadataExportOptions
    /// into the single MySettings int.
    /// </summary>
    private MetadataExportOptions GetDocumentsExportOptions()
    {
      MetadataExportOptions documentsExportOptions = MetadataExportOptions.None;
      if (this.CreateIndexes)
        documentsExportOptions |= MetadataExportOptions.CreateIndex;
      if (this.CreateThumbnails)
        documentsExportOptions |= MetadataExportOptions.CreateThumbnails;
      if (this.KeepTempFiles)
        documentsExportOptions |= MetadataExportOptions.KeepTempFiles;
      if (this.KeepTempFolder)
        documentsExportOptions |= MetadataExportOptions.KeepTempFolder;
      if (this.ReCreateIndexes)
        documentsExportOptions |= MetadataExportOptions.ReCreateIndex;
      if (this.ReCreateThumbnails)
        documentsExportOptions |= MetadataExportOptions.ReCreateThumbnails;
      if (this.IsFastExport)
        documentsExportOptions |= MetadataExportOptions.IsFastExport;
      return documentsExportOptions;
    }

    /// <summary>
    /// Saves the settings, clears the log and switches to the Export tab. It then runs the
    /// documents export in a background task with a newly resolved facade. The export runs only
    /// when the .odbx file exists and an id is set; otherwise the task does nothing and success is
    /// still reported. Any exception from the task is logged and reported as a failed export.
    /// </summary>
    private async Task InitializeAndExportSingleDocumentAsync(Guid documentObjectId)
    {
      MainViewModel._logger.Debug("InitializeAndExportSingleDocument");
      try
      {
        Settings.Default.MySettings = (int) (this.GetMetadataExportOptions() | this.GetDocumentsExportOptions());
        Settings.Default.Save();
        this.ClearLogMessages();
        this.ActiveTabItem = AvailableTabItems.Export;
        // The cancellation token stops the task only when cancellation comes before it starts; the
        // cancelled task then throws at the await and is reported as a failure.
        await Task.Run(async () =>
        {
          this.IsRunning = true;
          this.IsSuccess = true;
          // The facade is disposed when the task ends, after the export awaited inside it has
          // finished.
          using (IMetadataFacade facade = this.Scope.Resolve<IMetadataFacade>())
          {
            if (this.OdbxFileExists && this.ExportDocumentObjectId != Guid.Empty)
            {
              facade.InitializeFromFile(this.OdbxFilePath, true);
              facade.Login(new NetworkCredential(this.UserName, this.Password), null);
              MetadataExportOptions exportOptions = MetadataExportOptions.None;
              // GetDocumentsExportOptions reads dependency properties, so it runs on the
              // dispatcher.
              this.Dispatcher.Invoke(() => exportOptions = this.GetDocumentsExportOptions());
              await this.ExecuteDocumentsExportAsync(exportOptions, facade, documentObjectId);
            }
          }
        }, this._cancelationSource.Token);
        this.NotifyExportComplete(true);
      }
      catch (Exception ex)
      {
        MainViewModel._logger.Fatal(ex, "Export FAILED");
        this.NotifyExportComplete(false);
      }
      MainViewModel._logger.Info("Export finished @ " + DateTime.Now.ToLongTimeString());
    }

    /// <summary>
    /// Evaluates to "braraVio.SqlExport.Gui.ViewModels.MainViewModel". It is a property, not a
    /// static field, so the dependency property registrations above can use it during static
    /// initialization whatever the declaration order.
    /// </summary>
    private static string SettingsNamespace
    {
      get => typeof (MainViewModel).Namespace + ".MainViewModel";
    }

    /// <summary>
    /// Export work raises these progress handlers on background threads, so each one moves onto the
    /// dispatcher, with Dispatcher null-checked. The sub-progress bar stays visible for every
    /// action except Close. Multi-line headers are flattened, so "Table" + NewLine + "Orders"
    /// becomes "Table Orders"; a null header becomes an empty string.
    /// </summary>
    private void Export_OnSubProgressControl(object sender, ProgressControlEventArgs args)
    {
      Dispatcher?.Invoke(() =>
      {
        this.IsSubProgressVisible = args.Action != ProgressControlAction.Close;
        this.SubProgressHeader = args.Header?.Replace(Environment.NewLine, " ") ?? "";
      });
    }

    /// <summary>
    /// Only an Init action shows the total bar; any other action hides it. The header is taken as
    /// given.
    /// </summary>
    private void Export_OnProgressControl(object sender, ProgressControlEventArgs args)
    {
      Dispatcher?.Invoke(() =>
      {
        this.IsTotalProgressVisible = args.Action == ProgressControlAction.Init;
        this.TotalProgressHeader = args.Header;
      });
    }

    /// <summary>
    /// Updates are dropped while the total bar is hidden, so progress that arrives after a close
    /// action does not move it. Expected is written only when it differs, then Current; for
    /// example, Total 40 and Current 3 show 3 of 40.
    /// </summary>
    private void Export_OnNotifyProgress(object sender, ProgressEventArgs args)
    {
      Dispatcher?.Invoke(() =>
      {
        if (!this.IsTotalProgressVisible)
          return;
        if (this.TotalProgressExpected != args.Total)
        {
          this.TotalProgressExpected = args.Total;
        }
        this.TotalProgressCurrent = args.Current;
      });
    }

    /// <summary>
    /// Same rules as Export_OnNotifyProgress, applied to the sub-progress bar.
    /// </summary>
    private void Export_OnNotifySubProgress(object sender, ProgressEventArgs args)
    {
      Dispatcher?.Invoke(() =>
      {
        if (!this.IsSubProgressVisible)
          return;
        if (this.SubProgressExpected != args.Total)
        {
          this.SubProgressExpected = args.Total;
        }
        this.SubProgressCurrent = args.Current;
      });
    }

    /// <summary>
    /// Display name of the master tenant read from the target SQL database; set by
    /// InitializeMetadataTenants.
    /// </summary>
    public static readonly DependencyProperty CurrentDefaultTenantNameProperty = DependencyProperty.Register(nameof (CurrentDefaultTenantName), typeof (string), typeof (MainViewModel), new PropertyMetadata());
    public string CurrentDefaultTenantName
    {
      get => (string) this.GetValue(MainViewModel.CurrentDefaultTenantNameProperty);
      set => this.SetValue(MainViewModel.CurrentDefaultTenantNameProperty, value);
    }

    /// <summary>
    /// Raw property value returned by ReadDefaultTenantFromSql; the MetadataTenant helpers extract
    /// the tenant name and object id from it.
    /// </summary>
    public string CurrentMasterTenant { get; private set; }

    /// <summary>
    /// Saved per user like the other AppSettings toggles; GetMetadataExportOptions maps it to the
    /// Header flag.
    /// </summary>
    public static readonly DependencyProperty ExportDatabasePropertiesProperty = DependencyProperty.Register(nameof (ExportDatabaseProperties), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportDatabaseProperties), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel) || !(args.NewValue is bool newValue))
        return;
      AppSettings.Instance.SetValue("ExportDatabaseProperties", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    /// <summary>
    /// Master switch for the metadata export. Its default comes from
    /// Settings.Default.ExportMetadata, and the OdbxFilePath setter turns it off when no .odbx file
    /// exists.
    /// </summary>
    public static readonly DependencyProperty ExportMetadataProperty = DependencyProperty.Register(nameof (ExportMetadata), typeof (bool), typeof (MainViewModel), new PropertyMetadata(Settings.Default.ExportMetadata, (sender, args) =>
    {
      (((MainViewModel) sender)?.RunCommand as RelayCommand)?.OnCanExecuteChanged();
      Settings.Default.ExportMetadata = args.NewValue.To<bool>();
      Settings.Default.Save();
    }));
    /// <summary>
    /// Turning this off clears both default-password fields so no earlier entry remains; in both
    /// directions ValidateUserPassword then recomputes IsPasswordValid before the value is saved.
    /// </summary>
    public static readonly DependencyProperty ExportMetadataUsersPermissionsProperty = DependencyProperty.Register(nameof (ExportMetadataUsersPermissions), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportMetadataUsersPermissions), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel) || !(args.NewValue is bool newValue))
        return;
      if (!newValue)
      {
        mainViewModel.SecurePassword.Clear();
        mainViewModel.SecurePassword2.Clear();
      }
      mainViewModel.ValidateUserPassword();
      AppSettings.Instance.SetValue("ExportMetadataUsersPermissions", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    public static readonly DependencyProperty ExportMetadataLicensesProperty = DependencyProperty.Register(nameof (ExportMetadataLicenses), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportMetadataLicenses), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel) || !(args.NewValue is bool newValue))
        return;
      AppSettings.Instance.SetValue("ExportMetadataLicenses", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    /// <summary>
    /// Group switch: a change copies the new value to all five organisation-database sub-toggles
    /// before saving. GetMetadataExportOptions ignores those sub-toggles while the group is off.
    /// </summary>
    public static readonly DependencyProperty ExportMetadataOrgDbProperty = DependencyProperty.Register(nameof (ExportMetadataOrgDb), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportMetadataOrgDb), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel) || !(args.NewValue is bool newValue))
        return;
      mainViewModel.ExportMetadataTenants = newValue;
      mainViewModel.ExportMetadataTables = newValue;
      mainViewModel.ExportMetadataPersistVars = newValue;
      mainViewModel.ExportMetadataCustomFunctions = newValue;
      mainViewModel.ExportMetadataBinaryObjects = newValue;
      AppSettings.Instance.SetValue("ExportMetadataOrgDb", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    /// <summary>
    /// The five sub-toggles each save themselves per user, and each counts only while
    /// ExportMetadataOrgDb is on.
    /// </summary>
    public static readonly DependencyProperty ExportMetadataTablesProperty = DependencyProperty.Register(nameof (ExportMetadataTables), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportMetadataTables), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel) || !(args.NewValue is bool newValue))
        return;
      AppSettings.Instance.SetValue("ExportMetadataTables", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    public static readonly DependencyProperty ExportMetadataPersistVarsProperty = DependencyProperty.Register(nameof (ExportMetadataPersistVars), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportMetadataPersistVars), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel) || !(args.NewValue is bool newValue))
        return;
      AppSettings.Instance.SetValue("ExportMetadataPersistVars", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    public static readonly DependencyProperty ExportMetadataCustomFunctionsProperty = DependencyProperty.Register(nameof (ExportMetadataCustomFunctions), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportMetadataCustomFunctions), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel) || !(args.NewValue is bool newValue))
        return;
      AppSettings.Instance.SetValue("ExportMetadataCustomFunctions", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    public static readonly DependencyProperty ExportMetadataBinaryObjectsProperty = DependencyProperty.Register(nameof (ExportMetadataBinaryObjects), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportMetadataBinaryObjects), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), (sender, args) =>
    {
      if (!(sender is MainViewModel) || !(args.NewValue is bool newValue))
        return;
      AppSettings.Instance.SetValue("ExportMetadataBinaryObjects", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }));
    /// <summary>
    /// Its change handling is in ExportTenants_PropertyChanged, which also turns tenant selection
    /// on or off.
    /// </summary>
    public static readonly DependencyProperty ExportMetadataTenantsProperty = DependencyProperty.Register(nameof (ExportMetadataTenants), typeof (bool), typeof (MainViewModel), new PropertyMetadata(AppSettings.Instance.GetValue<bool>(nameof (ExportMetadataTenants), true, false, MainViewModel.SettingsNamespace, AppSettingsScope.CurrentUser), new PropertyChangedCallback(MainViewModel.ExportTenants_PropertyChanged)));
    /// <summary>
    /// When set and no password has been assigned yet, Execute_RunCommand calls AssignPasswordAsync
    /// before the export.
    /// </summary>
    public static readonly DependencyProperty IsAssignPasswordProperty = DependencyProperty.Register(nameof (IsAssignPassword), typeof (bool), typeof (MainViewModel));
    /// <summary>
    /// Set by AssignPasswordAsync after it succeeds, so a later Run does not assign the password
    /// again.
    /// </summary>
    public static readonly DependencyProperty IsPasswordAssignedProperty = DependencyProperty.Register(nameof (IsPasswordAssigned), typeof (bool), typeof (MainViewModel));
    /// <summary>
    /// Set once the password info box has been shown, so Execute_RunCommand shows it only on the
    /// first Run.
    /// </summary>
    public static readonly DependencyProperty IsPasswordInfoShownProperty = DependencyProperty.Register(nameof (IsPasswordInfoShown), typeof (bool), typeof (MainViewModel));
    /// <summary>
    /// Starts true. ValidateUserPassword recomputes it, and the metadata part of
    /// CanExecute_RunCommand requires it.
    /// </summary>
    public static readonly DependencyProperty IsPasswordValidProperty = DependencyProperty.Register(nameof (IsPasswordValid), typeof (bool), typeof (MainViewModel), new PropertyMetadata(true));
    /// <summary>
    /// The callback copies the value into the plain UserMarksLimit property through the dispatcher,
    /// so ExecuteMetadataExportAsync can read it from the background task without reading the
    /// dependency property.
    /// </summary>
    public static readonly DependencyProperty LimitUserMarksProperty = DependencyProperty.Register(nameof (LimitUserMarks), typeof (int), typeof (MainViewModel), new PropertyMetadata(1000, (sender, args) =>
    {
      if (!(sender is MainViewModel viewModel))
        return;
      viewModel.Dispatcher.Invoke((Action) (() => viewModel.UserMarksLimit = (int) args.NewValue));
    }));
    private int UserMarksLimit { get; set; } = 1000;

    public bool ExportDatabaseProperties
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportDatabasePropertiesProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportDatabasePropertiesProperty, value);
    }

    public bool ExportMetadata
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataProperty)).GetValueOrDefault();
      set => this.SetValue(MainViewModel.ExportMetadataProperty, value);
    }

    public bool ExportMetadataUsersPermissions
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataUsersPermissionsProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportMetadataUsersPermissionsProperty, value);
    }

    public bool ExportMetadataLicenses
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataLicensesProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportMetadataLicensesProperty, value);
    }

    public bool ExportMetadataOrgDb
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataOrgDbProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportMetadataOrgDbProperty, value);
    }

    public bool ExportMetadataTables
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataTablesProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportMetadataTablesProperty, value);
    }

    public bool ExportMetadataPersistVars
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataPersistVarsProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportMetadataPersistVarsProperty, value);
    }

    public bool ExportMetadataCustomFunctions
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataCustomFunctionsProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportMetadataCustomFunctionsProperty, value);
    }

    public bool ExportMetadataBinaryObjects
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataBinaryObjectsProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportMetadataBinaryObjectsProperty, value);
    }

    public bool ExportMetadataTenants
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportMetadataTenantsProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportMetadataTenantsProperty, value);
    }

    public bool IsAssignPassword
    {
      get => (bool) this.GetValue(MainViewModel.IsAssignPasswordProperty);
      set => this.SetValue(MainViewModel.IsAssignPasswordProperty, value);
    }

    public bool IsPasswordAssigned
    {
      get => (bool) this.GetValue(MainViewModel.IsPasswordAssignedProperty);
      set => this.SetValue(MainViewModel.IsPasswordAssignedProperty, value);
    }

    public bool IsPasswordInfoShown
    {
      get => (bool) this.GetValue(MainViewModel.IsPasswordInfoShownProperty);
      set => this.SetValue(MainViewModel.IsPasswordInfoShownProperty, value);
    }

    public bool IsPasswordValid
    {
      get => ((bool?) this.GetValue(MainViewModel.IsPasswordValidProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.IsPasswordValidProperty, value);
    }

    /// <summary>
    /// True while the two default-password entries differ. It is computed on each read and
    /// announced by ValidateUserPassword.
    /// </summary>
    public bool IsPasswordDifferent
    {
      get => !this.SecurePassword.SecureStringEqual(this.SecurePassword2, false);
    }

    public int LimitUserMarks
    {
      get => (int) this.GetValue(MainViewModel.LimitUserMarksProperty);
      set => this.SetValue(MainViewModel.LimitUserMarksProperty, value);
    }

    /// <summary>
    /// Plain flag kept in step by the OdbxFilePath setter, which also raises its change
    /// notification.
    /// </summary>
    public bool OdbxFileExists { get; set; }

    /// <summary>
    /// First entry of the new default password; ExecuteMetadataExportAsync passes it on as
    /// DefaultPassword.
    /// </summary>
    public SecureString SecurePassword { get; set; } = new SecureString();

    /// <summary>
    /// Confirmation entry that is compared with SecurePassword.
    /// </summary>
    public SecureString SecurePassword2 { get; set; } = new SecureString();

    /// <summary>
    /// Builds the hint from resource templates and the rules in Settings.Default. The first
    /// template gets MinLength and MaxLength. Only counts above zero add a part; parts are joined
    /// with the comma resource and then wrapped by the second template. For example, capitals 1,
    /// numeric 2 and symbols 0 gives the capitals text, a comma, then the numeric text. The note
    /// about empty passwords is appended last.
    /// </summary>
    public string PasswordErrorMessage
    {
      get
      {
        PasswordRules passwordRules = this.GetPasswordRules();
        string message = string.Format(Resources.Text_PasswordError_1, passwordRules.MinLength, passwordRules.MaxLength);
        if (passwordRules.MinCountCapitals > 0 || passwordRules.MinCountNumeric > 0 || passwordRules.MinCountSymbols > 0)
        {
          string extendedInfo = string.Empty;
          if (passwordRules.MinCountCapitals > 0)
            extendedInfo += string.Format(Resources.Text_PasswordError_Capitals, passwordRules.MinCountCapitals);
          if (passwordRules.MinCountNumeric > 0)
          {
            if (extendedInfo.Length > 0)
              extendedInfo += Resources.Text_PasswordError_Comma;
            extendedInfo += string.Format(Resources.Text_PasswordError_Numeric, passwordRules.MinCountNumeric);
          }
          if (passwordRules.MinCountSymbols > 0)
          {
            if (extendedInfo.Length > 0)
              extendedInfo += Resources.Text_PasswordError_Comma;
            extendedInfo += string.Format(Resources.Text_PasswordError_Symbols, passwordRules.MinCountSymbols);
          }
          message = string.Format(Resources.Text_PasswordError_2, message, extendedInfo);
        }
        if (passwordRules.CanBeEmpty)
          message += Resources.Text_PasswordError_Empty;
        return message;
      }
    }

    /// <summary>
    /// When empty passwords are allowed, the state is valid if both entries are empty, or if they
    /// match and pass ValidateRules. When they are not allowed, only the match-and-rules condition
    /// applies. It then announces the two derived properties so the hint and the mismatch marker
    /// update.
    /// </summary>
    public void ValidateUserPassword()
    {
      PasswordRules passwordRules = this.GetPasswordRules();
      // With CanBeEmpty true, two empty entries are valid; "abc" against an empty confirmation is
      // invalid because the first entry is not empty and the two differ.
      this.IsPasswordValid = passwordRules.CanBeEmpty ? this.SecurePassword.Length == 0 && this.SecurePassword2.Length == this.SecurePassword.Length || this.SecurePassword.SecureStringEqual(this.SecurePassword2, false) && passwordRules.ValidateRules(this.SecurePassword) : this.SecurePassword.SecureStringEqual(this.SecurePassword2, false) && passwordRules.ValidateRules(this.SecurePassword);
      this.OnPropertyChanged("IsPasswordDifferent");
      this.OnPropertyChanged("PasswordErrorMessage");
      (this.RunCommand as RelayCommand)?.OnCanExecuteChanged();
    }

    /// <summary>
    /// Shows the modal password info box over the main window and marks it as shown, so the next
    /// Run continues past the info step.
    /// </summary>
    private void Execute_ShowPasswordInfo(object obj)
    {
      new PasswordInfoBox()
      {
        Owner = Application.Current.MainWindow
      }.ShowDialog();
      this.IsPasswordInfoShown = true;
    }

    /// <summary>
    /// Copies the selections and credentials into a MetadataExport and runs it. It is called from
    /// the background export task, so it reads only plain members such as SelectedTenant,
    /// SecurePassword, HasValidDefaultTenant and UserMarksLimit. With no tenant selected, the name
    /// is null and the object id is Guid.Empty.
    /// </summary>
    private async Task ExecuteMetadataExportAsync(
      MetadataExportOptions metadataExportOptions)
    {
      await using (MetadataExport metadataExport = new MetadataExport(metadataExportOptions))
      {
        metadataExport.DatabasePath = this.OrgDbPath;
        metadataExport.DefaultTenantName = this.SelectedTenant?.Name;
        TenantInfo selectedTenant = this.SelectedTenant;
        metadataExport.DefaultTenantObjectId = selectedTenant != null ? selectedTenant.ObjectId : Guid.Empty;
        // DefaultPassword is the new default password from the two entry fields; it is separate
        // from Password, the .odb login password set below.
        metadataExport.DefaultPassword = new NetworkCredential("", this.SecurePassword).Password;
        metadataExport.HasValidDefaultTenant = this.HasValidDefaultTenant;
        metadataExport.LimitUserMarks = this.UserMarksLimit;
        metadataExport.OdbxFilePath = this.OdbxFilePath;
        metadataExport.Password = new NetworkCredential(string.Empty, this.Password).Password;
        metadataExport.UserName = this.UserName;
        metadataExport.UserMessage += this.Export_LogMessage;
        metadataExport.ProgressControl += this.Export_OnProgressControl;
        metadataExport.NotifyProgress += this.Export_OnNotifyProgress;
        metadataExport.SubProgressControl += this.Export_OnSubProgressControl;
        metadataExport.NotifySubProgress += this.Export_OnNotifySubProgress;
        try
        {
          // Logged through the same queue as the export's own messages, so it appears in order
          // with them.
          this.Export_LogMessage(this, new UserMessageEventArgs(DateTime.Now.ToString(CultureInfo.CurrentCulture) + " - " + Resources.Text_Initialized));
          await metadataExport.RunAsync();
        }
        finally
        {
          metadataExport.NotifySubProgress -= this.Export_OnNotifySubProgress;
          metadataExport.SubProgressControl -= this.Export_OnSubProgressControl;
          metadataExport.NotifyProgress -= this.Export_OnNotifyProgress;
          metadataExport.ProgressControl -= this.Export_OnProgressControl;
          metadataExport.UserMessage -= this.Export_LogMessage;
        }
      }
    }

    /// <summary>
    /// Keeps the tenant selector's enabled state in step with the tenants toggle, then saves the
    /// value per user.
    /// </summary>
    private static void ExportTenants_PropertyChanged(
      DependencyObject sender,
      DependencyPropertyChangedEventArgs args)
    {
      if (!(sender is MainViewModel mainViewModel) || !(args.NewValue is bool newValue))
        return;
      mainViewModel.IsTenantSelectEnabled = newValue;
      AppSettings.Instance.SetValue("ExportMetadataTenants", newValue, AppSettingsScope.CurrentUser, MainViewModel.SettingsNamespace);
      AppSettings.Instance.Save();
    }

    /// <summary>
    /// Sub-flags count only inside an active group. For example, ExportMetadataOrgDb off with
    /// Tables on gives no MetadataTables flag, and ExportDesignMetadata on with only LayoutFonts on
    /// gives LayoutFonts. Header, users and permissions, and licenses do not depend on a group.
    /// </summary>
    private MetadataExportOptions GetMetadataExportOptions()
    {
      MetadataExportOptions metadataExportOptions = MetadataExportOptions.None;
      if (this.ExportDatabaseProperties)
        metadataExportOptions |= MetadataExportOptions.Header;
      if (this.ExportMetadataUsersPermissions)
        metadataExportOptions |= MetadataExportOptions.MetadataUsersPermissions;
      if (this.ExportMetadataLicenses)
        metadataExportOptions |= MetadataExportOptions.MetadataLicenses;
      if (this.ExportMetadataOrgDb)
      {
        if (this.ExportMetadataTenants)
          metadataExportOptions |= MetadataExportOptions.MetadataTenants;
        if (this.ExportMetadataTables)
          metadataExportOptions |= MetadataExportOptions.MetadataTables;
        if (this.ExportMetadataPersistVars)
          metadataExportOptions |= MetadataExportOptions.MetadataPersistVars;
        if (this.ExportMetadataCustomFunctions)
          metadataExportOptions |= MetadataExportOptions.MetadataCustomFunctions;
        if (this.ExportMetadataBinaryObjects)
          metadataExportOptions |= MetadataExportOptions.MetadataBinaryObjects;
      }
      if (this.ExportDesignMetadata)
      {
        if (this.ExportLayoutFonts)
          metadataExportOptions |= MetadataExportOptions.LayoutFonts;
        if (this.ExportLayoutFrames)
          metadataExportOptions |= MetadataExportOptions.LayoutFrames;
        if (this.ExportUserMacros)
          metadataExportOptions |= MetadataExportOptions.UserMacros;
        if (this.ExportVbaModules)
          metadataExportOptions |= MetadataExportOptions.VbaModules;
        if (this.ExportWorkspaceGroups)
          metadataExportOptions |= MetadataExportOptions.WorkspaceGroups;
        if (this.ExportWorkspaces)
          metadataExportOptions |= MetadataExportOptions.Workspaces;
      }
      return metadataExportOptions;
    }

    /// <summary>
    /// Builds the rules from Settings.Default on each call, so a rule changed in the settings
    /// applies at the next validation.
    /// </summary>
    private PasswordRules GetPasswordRules()
    {
      return new PasswordRules(new PasswordRulesSettings()
      {
        MinLength = Settings.Default.PasswordMinLength,
        MaxLength = Settings.Default.PasswordMaxLength,
        MinCountCapitals = Settings.Default.PasswordCapital,
        MinCountNumeric = Settings.Default.PasswordNumeric,
        MinCountSymbols = Settings.Default.PasswordSpecial,
        CanBeEmpty = Settings.Default.PasswordAllowEmpty
      });
    }

    /// <summary>
    /// Set by InitializeMetadataTenants once a tenant has been chosen.
    /// </summary>
    public bool HasDefaultTenant { get; set; }

    /// <summary>
    /// True only when the chosen tenant has a non-empty object id; ExecuteMetadataExportAsync
    /// passes it on.
    /// </summary>
    public bool HasValidDefaultTenant { get; set; }

    public bool IsTenantSelectEnabled
    {
      get => (bool) this.GetValue(MainViewModel.IsTenantSelectEnabledProperty);
      set => this.SetValue(MainViewModel.IsTenantSelectEnabledProperty, value);
    }

    public static readonly DependencyProperty IsTenantSelectEnabledProperty = DependencyProperty.Register(nameof (IsTenantSelectEnabled), typeof (bool), typeof (MainViewModel), new PropertyMetadata(true));

    /// <summary>
    /// Filled by InitializeMetadataTenants, and sorted by name when there is more than one tenant.
    /// </summary>
    public ObservableCollection<TenantInfo> OdbTenantInfo { get; } = new ObservableCollection<TenantInfo>();

    /// <summary>
    /// Plain property, so ExecuteMetadataExportAsync can read it from the export task.
    /// </summary>
    public TenantInfo SelectedTenant { get; set; }

    /// <summary>
    /// Resets the tenant state, then picks the default tenant. With one tenant, that tenant is
    /// selected and selection stays disabled. With several, the first of these that matches is
    /// chosen: the master tenant stored in the target SQL database, the DefaultTenant property of
    /// the .odb, a tenant named Default (ignoring case), then the first by name. Selection is
    /// enabled only when there are several tenants and the SQL master tenant did not decide the
    /// choice.
    /// </summary>
    public void InitializeMetadataTenants(OrgDbController controller)
    {
      this.OdbTenantInfo.Clear();
      this.HasDefaultTenant = false;
      this.HasTenants = false;
      this.HasValidDefaultTenant = false;
      this.IsTenantSelectEnabled = false;
      // Reads the DefaultTenant property of the .odb as text, or null when the property collection
      // is missing or has no such item.
      string str = ((_Database) controller.OrgDatabase).Properties?.IsItem((object) "DefaultTenant") ?? false ? ((object) ((_Database) controller.OrgDatabase).Properties[(object) "DefaultTenant"].Value).ToString() : (string) null;
      // The SQL lookup runs only for SQL-table databases that have a target database name. Any
      // error from it is swallowed, so the tenants still load from the .odb.
      if (!string.IsNullOrEmpty(this.TargetSqlDatabaseName) && controller.IsSqlTableType)
      {
        try
        {
          this.CurrentMasterTenant = this.ReadDefaultTenantFromSql();
        }
        catch
        {
        }
        if (!string.IsNullOrEmpty(this.CurrentMasterTenant))
          this.CurrentDefaultTenantName = MetadataTenant.NameFromPropertyValue(this.CurrentMasterTenant);
      }
      DbTenants tenants = controller.Tenants;
      TenantInfo tenantInfo;
      if (tenants != null && tenants.Count > 0)
      {
        this.HasTenants = true;
        if (controller.Tenants.Count == 1)
        {
          tenantInfo = new TenantInfo(controller.Tenants[(object) 0]);
          this.OdbTenantInfo.Add(tenantInfo);
          this.SelectedTenant = this.OdbTenantInfo.First<TenantInfo>();
          this.HasDefaultTenant = true;
          this.HasValidDefaultTenant = tenantInfo.ObjectId != Guid.Empty;
        }
        else
        {
          // Guid.Parse throws on an Oid that is not a GUID, and the exception passes up to the
          // caller.
          foreach (DbTenant tenant in ((IEnumerable) controller.Tenants).Cast<DbTenant>().OrderBy<DbTenant, string>((Func<DbTenant, string>) (o => o.Name)))
            this.OdbTenantInfo.Add(new TenantInfo(tenant.Name, Guid.Parse(tenant.Oid)));
          this.SelectedTenant = null;
          bool flag = false;
          // When a master tenant name exists but matches no tenant here, the DefaultTenant
          // property of the .odb is not checked; the fallback below decides instead.
          if (!string.IsNullOrEmpty(this.CurrentDefaultTenantName))
          {
            tenantInfo = this.OdbTenantInfo.FirstOrDefault<TenantInfo>(p => p.ObjectId == MetadataTenant.ObjectIdFromPropertyValue(this.CurrentMasterTenant));
            if (tenantInfo != null)
            {
              this.SelectedTenant = tenantInfo;
              flag = true;
            }
          }
          else if (str != null)
          {
            // Guid.Parse throws if the property text is not a GUID; FirstOrDefault leaves
            // SelectedTenant null when no tenant has that id.
            Guid objectId = Guid.Parse(str);
            tenantInfo = this.OdbTenantInfo.FirstOrDefault<TenantInfo>(p => p.ObjectId == objectId);
            this.SelectedTenant = tenantInfo;
          }
          if (this.SelectedTenant == null)
          {
            // Picks a tenant named Default, otherwise the first; First cannot fail here because
            // this branch has at least two tenants.
            tenantInfo = this.OdbTenantInfo.FirstOrDefault<TenantInfo>(p => p.Name.Equals("Default", StringComparison.OrdinalIgnoreCase)) ?? this.OdbTenantInfo.First<TenantInfo>();
            this.SelectedTenant = tenantInfo;
          }
          this.HasValidDefaultTenant = this.SelectedTenant != null && this.SelectedTenant.ObjectId != Guid.Empty;
          this.HasDefaultTenant = true;
          // flag is true only when the SQL master tenant matched, which locks the selection.
          this.IsTenantSelectEnabled = this.OdbTenantInfo.Count > 1 && !flag;
        }
      }
    }

    /// <summary>
    /// Reads the master tenant value from the org.Properties table of the target database with
    /// change tracking off; a null result stays null through the null-conditional ToString.
    /// </summary>
    private string ReadDefaultTenantFromSql()
    {
      using (DataContext context = new DataContext(this.TargetSqlConnectionString))
      {
        context.Configuration.AutoDetectChangesEnabled = false;
        string str = SqlHelper.ExecuteScalar("SELECT [Value] FROM [org].[Properties] WHERE [Name] = N'Database.Settings.MasterTenant'", context)?.ToString();
        GC.Collect();
        return str;
      }
    }

    /// <summary>
    /// Sets each toggle from its bit in the mask, then sets each group switch to the OR of its
    /// sub-toggles. For example, a mask with only MetadataTables and LayoutFonts sets
    /// ExportMetadataOrgDb and ExportDesignMetadata to true. UserMacros and VbaModules do not count
    /// towards ExportDesignMetadata.
    /// </summary>
    internal void ParseMySettings(MetadataExportOptions mySettings)
    {
      this.ExportMetadataBinaryObjects = (mySettings & MetadataExportOptions.MetadataBinaryObjects) == MetadataExportOptions.MetadataBinaryObjects;
      this.ExportDatabaseProperties = (mySettings & MetadataExportOptions.Header) == MetadataExportOptions.Header;
      this.ExportMetadataCustomFunctions = (mySettings & MetadataExportOptions.MetadataCustomFunctions) == MetadataExportOptions.MetadataCustomFunctions;
      this.ExportMetadataLicenses = (mySettings & MetadataExportOptions.MetadataLicenses) == MetadataExportOptions.MetadataLicenses;
      this.ExportMetadataTables = (mySettings & MetadataExportOptions.MetadataTables) == MetadataExportOptions.MetadataTables;
      this.ExportMetadataPersistVars = (mySettings & MetadataExportOptions.MetadataPersistVars) == MetadataExportOptions.MetadataPersistVars;
      this.ExportMetadataTenants = (mySettings & MetadataExportOptions.MetadataTenants) == MetadataExportOptions.MetadataTenants;
      this.ExportMetadataUsersPermissions = (mySettings & MetadataExportOptions.MetadataUsersPermissions) == MetadataExportOptions.MetadataUsersPermissions;
      this.ExportMetadataOrgDb = this.ExportMetadataTenants | this.ExportMetadataTables | this.ExportMetadataPersistVars | this.ExportMetadataCustomFunctions | this.ExportMetadataBinaryObjects;
      this.ExportLayoutFonts = (mySettings & MetadataExportOptions.LayoutFonts) == MetadataExportOptions.LayoutFonts;
      this.ExportLayoutFrames = (mySettings & MetadataExportOptions.LayoutFrames) == MetadataExportOptions.LayoutFrames;
      this.ExportUserMacros = (mySettings & MetadataExportOptions.UserMacros) == MetadataExportOptions.UserMacros;
      this.ExportVbaModules = (mySettings & MetadataExportOptions.VbaModules) == MetadataExportOptions.VbaModules;
      this.ExportWorkspaceGroups = (mySettings & MetadataExportOptions.WorkspaceGroups) == MetadataExportOptions.WorkspaceGroups;
      this.ExportWorkspaces = (mySettings & MetadataExportOptions.Workspaces) == MetadataExportOptions.Workspaces;
      this.ExportDesignMetadata = this.ExportLayoutFonts | this.ExportLayoutFrames | this.ExportWorkspaceGroups | this.ExportWorkspaces;
    }

    /// <summary>
    /// Every tab change re-checks Next, Previous and Run, because all three depend on the active
    /// tab.
    /// </summary>
    public static readonly DependencyProperty ActiveTabItemProperty = DependencyProperty.Register(nameof (ActiveTabItem), typeof (AvailableTabItems), typeof (MainViewModel), new PropertyMetadata(AvailableTabItems.OrgDatabase, (sender, args) =>
    {
      (((MainViewModel) sender)?.MoveNextCommand as RelayCommand)?.OnCanExecuteChanged();
      (((MainViewModel) sender)?.MovePreviousCommand as RelayCommand)?.OnCanExecuteChanged();
      (((MainViewModel) sender)?.RunCommand as AsyncCommand)?.OnCanExecuteChanged();
    }));
    public AvailableTabItems ActiveTabItem
    {
      get => ((AvailableTabItems?) this.GetValue(MainViewModel.ActiveTabItemProperty)).GetValueOrDefault();
      set => this.SetValue(MainViewModel.ActiveTabItemProperty, value);
    }

    /// <summary>
    /// Set by the autoclose switch; InitializeAndRunAsync shuts the application down after the run
    /// when it is set.
    /// </summary>
    public bool AutoClose { get; set; }

    /// <summary>
    /// Set by the autostart switch; Setup then tests the connections and runs at once.
    /// </summary>
    public bool AutoStart { get; set; }

    /// <summary>
    /// Current structure-export engine; InitializeEngine disposes it and creates a new one before
    /// each pass.
    /// </summary>
    public Engine70 ExportEngine { get; set; }

    public bool HasTenants { get; private set; }

    public static readonly DependencyProperty IsCreateOdbBackupProperty = DependencyProperty.Register(nameof (IsCreateOdbBackup), typeof (bool), typeof (MainViewModel), new PropertyMetadata(true));
    public bool IsCreateOdbBackup
    {
      get => ((bool?) this.GetValue(MainViewModel.IsCreateOdbBackupProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.IsCreateOdbBackupProperty, value);
    }

    public static readonly DependencyProperty IsCreateSqlBackupProperty = DependencyProperty.Register(nameof (IsCreateSqlBackup), typeof (bool), typeof (MainViewModel), new PropertyMetadata(true));
    public bool IsCreateSqlBackup
    {
      get => ((bool?) this.GetValue(MainViewModel.IsCreateSqlBackupProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.IsCreateSqlBackupProperty, value);
    }

    public static readonly DependencyProperty IsSubProgressVisibleProperty = DependencyProperty.Register(nameof (IsSubProgressVisible), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false));
    public bool IsSubProgressVisible
    {
      get => ((bool?) this.GetValue(MainViewModel.IsSubProgressVisibleProperty)).GetValueOrDefault();
      set => this.SetValue(MainViewModel.IsSubProgressVisibleProperty, value);
    }

    public bool IsSuccess { get; private set; }

    public static readonly DependencyProperty IsTotalProgressVisibleProperty = DependencyProperty.Register(nameof (IsTotalProgressVisible), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false));
    public bool IsTotalProgressVisible
    {
      get => ((bool?) this.GetValue(MainViewModel.IsTotalProgressVisibleProperty)).GetValueOrDefault();
      set => this.SetValue(MainViewModel.IsTotalProgressVisibleProperty, value);
    }

    /// <summary>
    /// Set by Execute_TestOdbCommand. A change to the path, user name or password resets it, which
    /// disables Next and Run until the .odb is tested again.
    /// </summary>
    public static readonly DependencyProperty IsOdbTestedProperty = DependencyProperty.Register(nameof (IsOdbTested), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false, (sender, args) =>
    {
      (((MainViewModel) sender)?.MoveNextCommand as RelayCommand)?.OnCanExecuteChanged();
      (((MainViewModel) sender)?.RunCommand as AsyncCommand)?.OnCanExecuteChanged();
    }));
    public bool IsOdbTested
    {
      get => ((bool?) this.GetValue(MainViewModel.IsOdbTestedProperty)).GetValueOrDefault();
      set => this.SetValue(MainViewModel.IsOdbTestedProperty, value);
    }

    public static readonly DependencyProperty IsOdbTestFailedProperty = DependencyProperty.Register(nameof (IsOdbTestFailed), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false, (sender, args) => (((MainViewModel) sender)?.RunCommand as AsyncCommand)?.OnCanExecuteChanged()));
    public bool IsOdbTestFailed
    {
      get => ((bool?) this.GetValue(MainViewModel.IsOdbTestFailedProperty)).GetValueOrDefault();
      set => this.SetValue(MainViewModel.IsOdbTestFailedProperty, value);
    }

    /// <summary>
    /// Switch for the structure export, saved as Settings.Default.ExportSql.
    /// </summary>
    public static readonly DependencyProperty ExportDbStructureProperty = DependencyProperty.Register(nameof (ExportDbStructure), typeof (bool), typeof (MainViewModel), new PropertyMetadata(Settings.Default.ExportSql, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel))
        return;
      (mainViewModel.RunCommand as AsyncCommand)?.OnCanExecuteChanged();
      Settings.Default.ExportSql = (bool) args.NewValue;
      Settings.Default.Save();
    }));
    public bool ExportDbStructure
    {
      get => ((bool?) this.GetValue(MainViewModel.ExportDbStructureProperty)).GetValueOrDefault(true);
      set => this.SetValue(MainViewModel.ExportDbStructureProperty, value);
    }

    /// <summary>
    /// Cleared by TargetSqlConnectionChanged whenever any target connection setting changes.
    /// </summary>
    public static readonly DependencyProperty IsTargetSqlTestedProperty = DependencyProperty.Register(nameof (IsTargetSqlTested), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false, (sender, args) =>
    {
      (((MainViewModel) sender)?.MoveNextCommand as RelayCommand)?.OnCanExecuteChanged();
      (((MainViewModel) sender)?.RunCommand as AsyncCommand)?.OnCanExecuteChanged();
    }));
    public bool IsTargetSqlTested
    {
      get => ((bool?) this.GetValue(MainViewModel.IsTargetSqlTestedProperty)).GetValueOrDefault();
      set => this.SetValue(MainViewModel.IsTargetSqlTestedProperty, value);
    }

    public static readonly DependencyProperty IsTargetSqlTestFailedProperty = DependencyProperty.Register(nameof (IsTargetSqlTestFailed), typeof (bool), typeof (MainViewModel), new PropertyMetadata(false, (sender, args) => (((MainViewModel) sender)?.RunCommand as AsyncCommand)?.OnCanExecuteChanged()));
    public bool IsTargetSqlTestFailed
    {
      get => ((bool?) this.GetValue(MainViewModel.IsTargetSqlTestFailedProperty)).GetValueOrDefault();
      set => this.SetValue(MainViewModel.IsTargetSqlTestFailedProperty, value);
    }

    /// <summary>
    /// Plain field with change notification, so the export task can set it from a worker thread;
    /// CanExecute_RunCommand refuses to run while it is true.
    /// </summary>
    private bool _isRunning;
    public bool IsRunning
    {
      get => this._isRunning;
      set
      {
        if (this._isRunning == value)
          return;
        this._isRunning = value;
        this.OnPropertyChanged("IsRunning");
      }
    }

    /// <summary>
    /// Set by the .odb test from the table type of the database; it decides whether the SQL test
    /// includes the database name.
    /// </summary>
    public bool IsSqlDatabaseType { get; private set; }

    private string _orgDbPath;
    /// <summary>
    /// A new path clears both .odb test flags and resets the server mode. It sets the export mode
    /// to ExportFromOdb and stores the path in the settings without saving them. It derives the
    /// .odbx path by appending x, so "C:\Data\Org.odb" becomes "C:\Data\Org.odbx".
    /// </summary>
    public string OrgDbPath
    {
      get => this._orgDbPath;
      set
      {
        if (this._orgDbPath == value)
          return;
        this._orgDbPath = value;
        this.IsOdbTested = false;
        this.IsOdbTestFailed = false;
        this.OrgDbServerMode = OrgDbServerMode.Unknown;
        this.OnPropertyChanged("OrgDbPath");
        ((RelayCommand) this.TestOdbCommand).OnCanExecuteChanged();
        // BuildExportOptions is called explicitly because the ExtraOptionsMode setter rebuilds
        // only when the mode actually changes.
        this.ExtraOptionsMode = ExtraOptions.ExportFromOdb;
        this.BuildExportOptions();
        Settings.Default.OrgDbPath = this._orgDbPath;
        this.OdbxFilePath = this._orgDbPath + "x";
      }
    }

    public static readonly DependencyProperty OrgDbServerModeProperty = DependencyProperty.Register(nameof (OrgDbServerMode), typeof (OrgDbServerMode), typeof (MainViewModel), new PropertyMetadata(OrgDbServerMode.Unknown));
    private String _odbxFilePath;
    /// <summary>
    /// Keeps the path only when that file exists. Otherwise it stores an empty string, marks the
    /// file as missing and turns off the metadata export. CanExecute_RunCommand requires the .odbx
    /// for both metadata and documents.
    /// </summary>
    public String OdbxFilePath
    {
      get => _odbxFilePath;
      set
      {
        if (_odbxFilePath == value)
          return;
        if (File.Exists(value))
        {
          _odbxFilePath = value;
          OdbxFileExists = true;
        }
        else
        {
          _odbxFilePath = string.Empty;
          OdbxFileExists = false;
          ExportMetadata = false;
        }
        OnPropertyChanged("OdbxFilePath");
        OnPropertyChanged("OdbxFileExists");
      }
    }

    public OrgDbServerMode OrgDbServerMode
    {
      get
      {
        return ((OrgDbServerMode?) GetValue(MainViewModel.OrgDbServerModeProperty)).GetValueOrDefault();
      }
      set => SetValue(MainViewModel.OrgDbServerModeProperty, value);
    }

    private object _selectedItem;
    /// <summary>
    /// Setting a selection re-announces four option properties so bound controls read them again;
    /// the value itself is not interpreted here.
    /// </summary>
    public object SelectedItem
    {
      get => this._selectedItem;
      set
      {
        this._selectedItem = value;
        this.OnPropertyChanged("ExtraOptionsMode");
        this.OnPropertyChanged("ExportStructureMode");
        this.OnPropertyChanged("TargetSqlServerMode");
        this.OnPropertyChanged("TargetAuthenticationMode");
      }
    }

    public object SelectedSqlServer { get; set; }

    public static readonly DependencyProperty SelectedSqlServerProperty = DependencyProperty.Register(nameof (SelectedSqlServer), typeof (object), typeof (MainViewModel), new PropertyMetadata(null, (sender, args) => (((MainViewModel) sender)?.RunCommand as AsyncCommand)?.OnCanExecuteChanged()));
    /// <summary>
    /// The source-side settings feed SourceSqlConnectionString; each change saves the value and
    /// re-announces that string.
    /// </summary>
    public static readonly DependencyProperty SourceAuthenticationModeProperty = DependencyProperty.Register(nameof (SourceAuthenticationMode), typeof (AuthenticationMode), typeof (MainViewModel), new PropertyMetadata(AuthenticationMode.Windows, (sender, args) =>
    {
      Settings.Default.SourceSqlAuthenticationMode = args.NewValue.ToString();
      ((MainViewModel) sender)?.OnPropertyChanged("SourceSqlConnectionString");
      (((MainViewModel) sender)?.RunCommand as AsyncCommand)?.OnCanExecuteChanged();
    }));
    public AuthenticationMode SourceAuthenticationMode
    {
      get => ((AuthenticationMode?) GetValue(MainViewModel.SourceAuthenticationModeProperty)).GetValueOrDefault();
      set => SetValue(MainViewModel.SourceAuthenticationModeProperty, value);
    }
    /// <summary>
    /// Built on each read, with the password masked.
    /// </summary>
    public string SourceSqlConnectionString => BuildSourceSqlConnectionString();

    public static readonly DependencyProperty SourceSqlUserIdProperty = DependencyProperty.Register(nameof (SourceSqlUserId), typeof (string), typeof (MainViewModel), new PropertyMetadata(Settings.Default.SourceSqlUserId, (sender, args) =>
    {
      Settings.Default.SourceSqlUserId = args.NewValue as string;
      ((MainViewModel) sender)?.OnPropertyChanged("SourceSqlConnectionString");
      (((MainViewModel) sender)?.RunCommand as AsyncCommand)?.OnCanExecuteChanged();
    }));
    public string SourceSqlUserId
    {
      get => (string) this.GetValue(MainViewModel.SourceSqlUserIdProperty);
      set => this.SetValue(MainViewModel.SourceSqlUserIdProperty, value);
    }

    /// <summary>
    /// Not saved; a change only re-announces the source connection string.
    /// </summary>
    public static readonly DependencyProperty SourceSqlUserPasswordProperty = DependencyProperty.Register(nameof (SourceSqlUserPassword), typeof (SecureString), typeof (MainViewModel), new PropertyMetadata(null, (sender, args) =>
    {
      ((MainViewModel) sender)?.OnPropertyChanged("SourceSqlConnectionString");
    }));
    public SecureString SourceSqlUserPassword
    {
      get => (SecureString) this.GetValue(MainViewModel.SourceSqlUserPasswordProperty);
      set => this.SetValue(MainViewModel.SourceSqlUserPasswordProperty, value);
    }

    public static readonly DependencyProperty SourceSqlDatabaseNameProperty = DependencyProperty.Register(nameof (SourceSqlDatabaseName), typeof (string), typeof (MainViewModel), new PropertyMetadata(Settings.Default.SourceSqlDatabaseName, (sender, args) =>
    {
      if (!(sender is MainViewModel mainViewModel))
        return;
      Settings.Default.SourceSqlDatabaseName = args.NewValue as string;
      mainViewModel.OnPropertyChanged("SourceSqlConnectionString");
      (mainViewModel.RunCommand as AsyncCommand)?.OnCanExecuteChanged();
    }));
    public string SourceSqlDatabaseName
    {
      get => (string) this.GetValue(MainViewModel.SourceSqlDatabaseNameProperty);
      set => this.SetValue(MainViewModel.SourceSqlDatabaseNameProperty, value);
    }

    private string _userName;
    /// <summary>
    /// A new user name clears the .odb test flags, resets the server mode and stores the name in
    /// the settings without saving them.
    /// </summary>
    public string UserName
    {
      get => this._userName;
      set
      {
        if (this._userName == value)
          return;
        this._userName = value;
        this.IsOdbTested = false;
        this.IsOdbTestFailed = false;
        this.OrgDbServerMode = OrgDbServerMode.Unknown;
        this.OnPropertyChanged("UserName");
        ((RelayCommand) this.TestOdbCommand).OnCanExecuteChanged();
        Settings.Default.OrgDbUsername = this._userName;
      }
    }

    private SecureString _password;
    /// <summary>
    /// Has no equality check and no change notification; any assignment, even of the same instance,
    /// clears the .odb test result.
    /// </summary>
    public SecureString Password
    {
      get => this._password;
      set
      {
        this._password = value;
        this.IsOdbTested = false;
        this.IsOdbTestFailed = false;
        this.OrgDbServerMode = OrgDbServerMode.Unknown;
      }
    }

    /// <summary>
    /// Each target connection setting saves itself and calls TargetSqlConnectionChanged, which
    /// clears the SQL test result.
    /// </summary>
    public static readonly DependencyProperty TargetAuthenticationModeProperty = DependencyProperty.Register(nameof (TargetAuthenticationMode), typeof (AuthenticationMode), typeof (MainViewModel), new PropertyMetadata(AuthenticationMode.Windows, (sender, args) =>
    {
      AuthenticationMode newValue = (AuthenticationMode) args.NewValue;
      Settings.Default.TargetSqlAuthenticationMode = newValue.ToString();
      MainViewModel.TargetSqlConnectionChanged(sender, args);
    }));
    public AuthenticationMode TargetAuthenticationMode
    {
      get
      {
        return ((AuthenticationMode?) this.GetValue(MainViewModel.TargetAuthenticationModeProperty)).GetValueOrDefault();
      }
      set => this.SetValue(MainViewModel.TargetAuthenticationModeProperty, value);
    }

    public static readonly DependencyProperty TargetSqlDatabaseNameProperty = DependencyProperty.Register(nameof (TargetSqlDatabaseName), typeof (string), typeof (MainViewModel), new PropertyMetadata(Settings.Default.TargetSqlDatabaseName, (sender, args) =>
    {
      Settings.Default.TargetSqlDatabaseName = args.NewValue as string;
      MainViewModel.TargetSqlConnectionChanged(sender, args);
    }));
    /// <summary>
    /// The default parses the stored instance mode and falls back to ExpressEdition when nothing is
    /// stored; a stored string that names no enum member makes Enum.Parse throw during type
    /// initialization.
    /// </summary>
    public static readonly DependencyProperty TargetSqlServerInstanceModeProperty = DependencyProperty.Register(nameof (TargetSqlServerInstanceMode), typeof (SqlServerInstanceMode), typeof (MainViewModel), new PropertyMetadata(Enum.Parse(typeof (SqlServerInstanceMode), Settings.Default.TargetSqlInstanceMode ?? SqlServerInstanceMode.ExpressEdition.ToString()), (sender, args) =>
    {
      Settings.Default.TargetSqlInstanceMode = args.NewValue.ToString();
      MainViewModel.TargetSqlConnectionChanged(sender, args);
    }));
    /// <summary>
    /// TryParse guards the default, so an unknown stored value falls back to Local. The callback
    /// saves only defined enum values, but every change still clears the SQL test.
    /// </summary>
    public static readonly DependencyProperty TargetSqlServerModeProperty = DependencyProperty.Register(nameof (TargetSqlServerMode), typeof (SqlServerMode), typeof (MainViewModel), new PropertyMetadata(Enum.TryParse<SqlServerMode>(Settings.Default.TargetSqlServerMode, out SqlServerMode _) ? Enum.Parse(typeof (SqlServerMode), Settings.Default.TargetSqlServerMode) : SqlServerMode.Local, (sender, args) =>
    {
      if (Enum.IsDefined(typeof (SqlServerMode), args.NewValue))
        Settings.Default.TargetSqlServerMode = args.NewValue.ToString();
      MainViewModel.TargetSqlConnectionChanged(sender, args);
    }));
    public static readonly DependencyProperty TargetSqlInstanceNameProperty = DependencyProperty.Register(nameof (TargetSqlInstanceName), typeof (string), typeof (MainViewModel), new PropertyMetadata(Settings.Default.TargetSqlInstanceName, (sender, args) =>
    {
      Settings.Default.TargetSqlInstanceName = args.NewValue as string;
      MainViewModel.TargetSqlConnectionChanged(sender, args);
    }));
    public static readonly DependencyProperty TargetSqlUserIdProperty = DependencyProperty.Register(nameof (TargetSqlUserId), typeof (string), typeof (MainViewModel), new PropertyMetadata(Settings.Default.TargetSqlUserId, (sender, args) =>
    {
      Settings.Default.TargetSqlUserId = args.NewValue as string;
      MainViewModel.TargetSqlConnectionChanged(sender, args);
    }));
    /// <summary>
    /// The password is not saved; a change only clears the connection test.
    /// </summary>
    public static readonly DependencyProperty TargetSqlUserPasswordProperty = DependencyProperty.Register(nameof (TargetSqlUserPassword), typeof (SecureString), typeof (MainViewModel), new PropertyMetadata(null, new PropertyChangedCallback(MainViewModel.TargetSqlConnectionChanged)));

    public SqlServerMode TargetSqlServerMode
    {
      get => ((SqlServerMode?) this.GetValue(MainViewModel.TargetSqlServerModeProperty)).GetValueOrDefault(SqlServerMode.Network);
      set => this.SetValue(MainViewModel.TargetSqlServerModeProperty, value);
    }

    public SqlServerInstanceMode TargetSqlServerInstanceMode
    {
      get => ((SqlServerInstanceMode?) this.GetValue(MainViewModel.TargetSqlServerInstanceModeProperty)).GetValueOrDefault(SqlServerInstanceMode.StandardInstance);
      set => this.SetValue(MainViewModel.TargetSqlServerInstanceModeProperty, value);
    }

    public string TargetSqlInstanceName
    {
      get => (string) this.GetValue(MainViewModel.TargetSqlInstanceNameProperty);
      set => this.SetValue(MainViewModel.TargetSqlInstanceNameProperty, value);
    }

    public string TargetSqlUserId
    {
      get => (string) this.GetValue(MainViewModel.TargetSqlUserIdProperty);
      set => this.SetValue(MainViewModel.TargetSqlUserIdProperty, value);
    }

    public SecureString TargetSqlUserPassword
    {
      get => (SecureString) this.GetValue(MainViewModel.TargetSqlUserPasswordProperty);
      set => this.SetValue(MainViewModel.TargetSqlUserPasswordProperty, value);
    }

    public string TargetSqlDatabaseName
    {
      get => (string) this.GetValue(MainViewModel.TargetSqlDatabaseNameProperty);
      set => this.SetValue(MainViewModel.TargetSqlDatabaseNameProperty, value);
    }

    /// <summary>
    /// Full string with the real password, used for the export;
    /// TargetSqlConnectionStringWithHiddenPassword is the display form, with one asterisk per
    /// password character.
    /// </summary>
    public string TargetSqlConnectionString => this.BuildTargetSqlConnectionString(true);

    public string TargetSqlConnectionStringWithHiddenPassword
    {
      get => this.BuildTargetSqlConnectionString();
    }

    private bool _dropExistingSqlDb;
    /// <summary>
    /// Like the next three settings, a change here rebuilds ExportOptions.
    /// </summary>
    public bool DropExistingSqlDb
    {
      get => this._dropExistingSqlDb;
      set
      {
        if (this._dropExistingSqlDb == value)
          return;
        this._dropExistingSqlDb = value;
        this.OnPropertyChanged("DropExistingSqlDb");
        this.BuildExportOptions();
      }
    }

    private ExtraOptions _extraOptionsMode;
    public ExtraOptions ExtraOptionsMode
    {
      get => this._extraOptionsMode;
      set
      {
        if (this._extraOptionsMode == value)
          return;
        this._extraOptionsMode = value;
        this.OnPropertyChanged("ExtraOptionsMode");
        this.BuildExportOptions();
      }
    }

    private bool _exportMissingObjects;
    public bool ExportMissingObjects
    {
      get => this._exportMissingObjects;
      set
      {
        if (this._exportMissingObjects == value)
          return;
        this._exportMissingObjects = value;
        this.OnPropertyChanged("ExportMissingObjects");
        this.BuildExportOptions();
      }
    }

    private StructureExportMode _exportStructureMode;
    public StructureExportMode ExportStructureMode
    {
      get => this._exportStructureMode;
      set
      {
        if (this._exportStructureMode == value)
          return;
        this._exportStructureMode = value;
        this.OnPropertyChanged("ExportStructureMode");
        this.BuildExportOptions();
      }
    }

    /// <summary>
    /// Engine option flags built by BuildExportOptions; InitializeAndRunAsync may swap them for a
    /// while to run in two passes.
    /// </summary>
    public ExportOptionsEnum ExportOptions { get; set; }
    /// <summary>
    /// Collected log text. LogMessages and ExportComplete append to it under _messageGuard, and the
    /// timer drain appends to it on the dispatcher.
    /// </summary>
    private readonly StringBuilder _messageBuilder = new StringBuilder();
    /// <summary>
    /// Resolved from the current global scope at construction; used to publish status and warning
    /// messages.
    /// </summary>
    private readonly IMessageDispatcher _messageDispatcher = ComponentFactory.CurrentScope.Resolve<IMessageDispatcher>();

    /// <summary>
    /// Reading returns a copy of the current text. Assigning appends a line instead of replacing
    /// the text, then raises the change notification.
    /// </summary>
    public string LogMessages
    {
      get
      {
        lock (_messageGuard)
          return this._messageBuilder.ToString();
      }
      set
      {
        lock (_messageGuard)
          this._messageBuilder.AppendLine(value);
        this.OnPropertyChanged(nameof (LogMessages));
      }
    }

    /// <summary>
    /// Asks ScriptController on each read; InitializeAndRunAsync selects every entry through it
    /// unless only the selected scripts should run.
    /// </summary>
    public static List<ScriptInformation> ScriptList
    {
      get => ScriptController.GetScriptList();
    }

    /// <summary>
    /// Reset to false by BuildExportOptions each time the export options are rebuilt.
    /// </summary>
    private bool _executeOnlySelectedScripts;
    public bool ExecuteOnlySelectedScripts
    {
      get => this._executeOnlySelectedScripts;
      set
      {
        if (this._executeOnlySelectedScripts == value)
          return;
        this._executeOnlySelectedScripts = value;
        this.OnPropertyChanged(nameof (ExecuteOnlySelectedScripts));
      }
    }

    public ICommand CloseCommand { get; set; }

    public InteractionRequest<IConfirmation> ShowInfoBox { get; }

    public InteractionRequest<IConfirmation> ShowMessageBox { get; }

    public InteractionRequest<IConfirmation> ShowPasswordInfoBox { get; }

    public ICommand InfoCommand { get; set; }

    public ICommand MoveNextCommand { get; }

    public ICommand MovePreviousCommand { get; }

    public ICommand RunCommand { get; set; }

    public ICommand SelectDatabaseCommand { get; set; }

    public ICommand SelectedTabChanged { get; }

    public ICommand ShowPasswordInfo { get; }

    public ICommand TestOdbCommand { get; }

    public ICommand TestSqlConnection { get; }

    /// <summary>
    /// Backing list of SQL Server instances, filled by EnumerateServers through the application
    /// dispatcher.
    /// </summary>
    private readonly ObservableCollection<ServerInstanceInfo> _serverInfo = new ObservableCollection<ServerInstanceInfo>();
    public ObservableCollection<ServerInstanceInfo> ServerInfo => this._serverInfo;

    /// <summary>
    /// One progress row per table; ExportEngineOnTableExportStatus adds and removes them.
    /// </summary>
    public ObservableCollection<TableExportItem> TableExportItems { get; } = new ObservableCollection<TableExportItem>();

    /// <summary>
    /// Completion callback with an IAsyncResult signature; it clears IsRunning and appends the
    /// engine's success or error text to the log.
    /// </summary>
    public void ExportComplete(IAsyncResult ar)
    {
      this.IsRunning = false;
      lock (this._messageGuard)
        this._messageBuilder.AppendLine(this.ExportEngine.Success ? Resources.Text_ExportSuccessful : Resources.Text_ErrorOccuredOnExport);
    }

    /// <summary>
    /// Filled by Export_LogMessage from any thread and emptied by LogMessagesTimer_Callback on the
    /// dispatcher.
    /// </summary>
    private readonly Queue<UserMessageEventArgs> _messageQueue = new Queue<UserMessageEventArgs>();
    /// <summary>
    /// Clears IsRunning and shows the result box; the box is raised through the dispatcher so the
    /// method can be called from any thread.
    /// </summary>
    public void NotifyExportComplete(bool success)
    {
      this.IsRunning = false;
      DefaultConfirmation confirmation = new DefaultConfirmation()
      {
        Title = Resources.Title_Application,
        Content = (success ? Resources.Text_ExportSuccessful : Resources.Text_ErrorOccuredOnExport)
      };
      Dispatcher?.Invoke(() => this.ShowMessageBox.Raise(confirmation));
    }

    /// <summary>
    /// Runs once; a second call throws InvalidOperationException. Without arguments, the last used
    /// connection values are loaded from Settings.Default, and each enum falls back to a default
    /// when the stored text does not parse. With arguments, HandleArguments applies them. With
    /// AutoStart, a path and a user name, it runs the .odb test, the SQL test and the Run command
    /// in turn; otherwise it logs an error that lists the arguments.
    /// </summary>
    public void Setup(string[] args = null)
    {
      if (this.IsSetupDone)
        throw new InvalidOperationException();
      this.IsSetupDone = true;
      if (args == null || args.Length == 0)
      {
        this.OrgDbPath = Settings.Default.OrgDbPath;
        this.UserName = Settings.Default.OrgDbUsername;
        AuthenticationMode result1;
        this.SourceAuthenticationMode = Enum.TryParse<AuthenticationMode>(Settings.Default.SourceSqlAuthenticationMode, out result1) ? result1 : AuthenticationMode.Windows;
        this.SourceSqlDatabaseName = Settings.Default.SourceSqlDatabaseName;
        this.SourceSqlUserId = Settings.Default.SourceSqlUserId;
        AuthenticationMode result2;
        this.TargetAuthenticationMode = Enum.TryParse<AuthenticationMode>(Settings.Default.TargetSqlAuthenticationMode, out result2) ? result2 : AuthenticationMode.Windows;
        this.TargetSqlDatabaseName = Settings.Default.TargetSqlDatabaseName;
        this.TargetSqlInstanceName = Settings.Default.TargetSqlInstanceName;
        SqlServerMode result3;
        this.TargetSqlServerMode = Enum.TryParse<SqlServerMode>(Settings.Default.TargetSqlServerMode, out result3) ? result3 : SqlServerMode.Local;
        this.TargetSqlUserId = Settings.Default.TargetSqlUserId;
      }
      else
      {
        this.HandleArguments(args);
        if (this.AutoStart && !string.IsNullOrEmpty(this.OrgDbPath) && !string.IsNullOrEmpty(this.UserName))
        {
          // Execute_TestOdbCommand is async void, but on success it sets IsOdbTested before its
          // first await, so the flag is already current when Execute returns.
          this.TestOdbCommand.Execute(null);
          if (!this.IsOdbTested)
            return;
          // The SQL test also sets IsTargetSqlTested before its first await, so CanExecute below
          // sees the result.
          this.TestSqlConnection.Execute(null);
          if (this.RunCommand.CanExecute(null))
            this.RunCommand.Execute(null);
        }
        else
        {
          this.Export_LogMessage(this, new UserMessageEventArgs(Resources.Text_IncompleteOrInvalidParameters + ":", UserMessageSeverity.Stop));
          // Arguments that contain password= are masked before logging; for example,
          // "/odbuserpassword=abc" is logged as "/odbuserpassword=***".
          this.Export_LogMessage(this, new UserMessageEventArgs(string.Join(" ", args.Select<string, string>(arg => arg.IndexOf("password=", StringComparison.OrdinalIgnoreCase) >= 0 ? arg.Substring(0, arg.IndexOf('=') + 1) + "***" : arg)), UserMessageSeverity.Stop));
        }
      }
    }

    /// <summary>
    /// Second entry point: takes a prepared engine and starts the structure export on a background
    /// task without waiting for it.
    /// </summary>
    public void Setup(Engine70 engine)
    {
      if (this.IsSetupDone)
        throw new InvalidOperationException();
      this.InitializeEngine(engine);
      Task.Run(async () => await this.RunSqlExportAsync());
    }

    /// <summary>
    /// CompareExchange with equal values works as an atomic read; Exchange writes 1 or 0.
    /// </summary>
    private bool IsSetupDone
    {
      get => Interlocked.CompareExchange(ref this._isSetupDone, 0, 0) == 1;
      set => Interlocked.Exchange(ref this._isSetupDone, value ? 1 : 0);
    }

    /// <summary>
    /// Saves the current option mask before shutting down, after stopping the log timer and
    /// cancelling the shared token so that no further log pass or queued export task starts. If any
    /// step throws, the error is logged and the shutdown is skipped.
    /// </summary>
    private void Execute_CloseCommand(object o)
    {
      try
      {
        this._messageTimer.Change(-1, -1);
        this._cancelationSource.Cancel();
        Settings.Default.MySettings = (int) (this.GetMetadataExportOptions() | this.GetDocumentsExportOptions());
        Settings.Default.Save();
        Application.Current.Shutdown();
      }
      catch (Exception ex)
      {
        MainViewModel._logger.Error(ex);
      }
    }

    /// <summary>
    /// Reads the file version and the product version from the file of the executing assembly; a
    /// failure shows a plain message box with the stack trace.
    /// </summary>
    private void Execute_InfoCommand(object o)
    {
      try
      {
        FileVersionInfo versionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
        ShowInfoBox.Raise(new DefaultConfirmation()
        {
          Title = Resources.Title_Application,
          Content = (Resources.Text_Version + ": " + versionInfo.FileVersion + Environment.NewLine + Resources.Text_ProductVersion + ": " + versionInfo.ProductVersion)
        });
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message + Environment.NewLine + ex.InnerException?.ToString() + Environment.NewLine + ex.StackTrace, "braraVio SQL-Export", MessageBoxButton.OK, MessageBoxImage.Hand);
      }
    }

    /// <summary>
    /// Moves forward one tab, or two in two cases: from SqlDatabase when an .odbx exists but the
    /// SQL test has not passed, and from Options when no .odbx exists. The enum is stepped by
    /// arithmetic, so these jumps depend on the declaration order of AvailableTabItems. Nothing
    /// happens on Export.
    /// </summary>
    private void Execute_MoveNextCommand(object o)
    {
      if (this.ActiveTabItem == AvailableTabItems.SqlDatabase && this.OdbxFileExists && !this.IsTargetSqlTested)
        this.ActiveTabItem = this.ActiveTabItem + 2;
      else if (this.ActiveTabItem == AvailableTabItems.Options && !this.OdbxFileExists)
        this.ActiveTabItem = this.ActiveTabItem + 2;
      else if (this.ActiveTabItem < AvailableTabItems.Export)
        this.ActiveTabItem = this.ActiveTabItem + 1;
    }

    /// <summary>
    /// Reverse of Execute_MoveNextCommand. From Export it steps back three without .odbx and SQL
    /// test, or two without .odbx only; from Metadata it steps back two without a SQL test.
    /// Otherwise it steps back one, never below OrgDatabase.
    /// </summary>
    private void Execute_MovePreviousCommand(object o)
    {
      if (this.ActiveTabItem == AvailableTabItems.Export && !this.OdbxFileExists && !this.IsTargetSqlTested)
        this.ActiveTabItem = this.ActiveTabItem - 3;
      else if (this.ActiveTabItem == AvailableTabItems.Export && !this.OdbxFileExists)
        this.ActiveTabItem = this.ActiveTabItem - 2;
      else if (this.ActiveTabItem == AvailableTabItems.Metadata && !this.IsTargetSqlTested)
        this.ActiveTabItem = this.ActiveTabItem - 2;
      else if (this.ActiveTabItem > AvailableTabItems.OrgDatabase)
        this.ActiveTabItem = this.ActiveTabItem - 1;
    }

    /// <summary>
    /// Next is allowed on Options and Metadata at any time, on OrgDatabase after a passed .odb
    /// test, and on SqlDatabase after a passed SQL test or when an .odbx exists; it is disabled on
    /// Export.
    /// </summary>
    private bool CanExecute_MoveNextCommand(object arg)
    {
      if (this.ActiveTabItem == AvailableTabItems.Options || this.ActiveTabItem == AvailableTabItems.Metadata)
        return true;
      if (this.ActiveTabItem == AvailableTabItems.OrgDatabase && this.IsOdbTested)
        return true;
      return this.ActiveTabItem == AvailableTabItems.SqlDatabase && (this.IsTargetSqlTested || this.OdbxFileExists);
    }

    /// <summary>
    /// Never allowed while running. The structure export needs a path and a user, a server name in
    /// Network mode, SQL credentials in SqlServer mode, a target database, a source database when
    /// exporting from SQL, and both tests passed. The metadata export needs an .odbx, a passed .odb
    /// test and a valid default password. ExportDocuments is checked only when neither the
    /// structure nor the metadata export is on.
    /// </summary>
    private bool CanExecute_RunCommand(object parameter)
    {
      if (this.IsRunning)
        return false;
      // Each part in parentheses reads "not this mode, or that mode's requirement is met"; for
      // example, with Windows authentication the user and password check is skipped.
      bool canExportDbStructure = !string.IsNullOrEmpty(this.OrgDbPath) && !string.IsNullOrEmpty(this.UserName) && (this.TargetSqlServerMode != SqlServerMode.Network || !string.IsNullOrEmpty(this.TargetSqlInstanceName)) && (this.TargetAuthenticationMode != AuthenticationMode.SqlServer || !string.IsNullOrEmpty(this.TargetSqlUserId) && this.TargetSqlUserPassword != null) && !string.IsNullOrEmpty(this.TargetSqlDatabaseName) && (this.ExtraOptionsMode != ExtraOptions.ExportFromSql || !string.IsNullOrEmpty(this.SourceSqlDatabaseName)) && this.IsOdbTested && this.IsTargetSqlTested;
      bool canExportMetadata = this.OdbxFileExists && this.IsOdbTested && this.IsPasswordValid;
      bool canExportDocuments = this.OdbxFileExists && this.IsOdbTested;
      if (this.ExportDbStructure && this.ExportMetadata)
        return canExportDbStructure & canExportMetadata;
      if (!this.ExportDbStructure && this.ExportMetadata)
        return canExportMetadata;
      if (this.ExportDbStructure && !this.ExportMetadata)
        return canExportDbStructure;
      if (this.ExportDocuments)
        return canExportDocuments;
      return false;
    }

    /// <summary>
    /// Before a metadata export with a non-empty .odb password, the first Run only moves to the
    /// Metadata tab and shows the password info; the next Run continues. If assigning a password
    /// was chosen and has not been done yet, it is assigned before the export starts.
    /// </summary>
    private async Task Execute_RunCommand(object o)
    {
      if (this.OdbxFileExists && this.ExportMetadata)
      {
        SecureString password = this.Password;
        if (password != null && password.Length > 0 && !this.IsPasswordInfoShown && !this.IsAssignPassword && !this.IsPasswordAssigned)
        {
          this.ActiveTabItem = AvailableTabItems.Metadata;
          this.ShowPasswordInfo.Execute(null);
          return;
        }
        if (this.IsAssignPassword && !this.IsPasswordAssigned)
          await this.AssignPasswordAsync(this.UserName, this.Password);
      }
      await this.InitializeAndRunAsync();
    }

    /// <summary>
    /// Logs in to the .odb to learn the current user's object id, then opens the security context
    /// from the .odbx. It creates the user with that id and name if missing, and sets the password
    /// with an empty old password. COM errors publish an open-failed message and are rethrown. The
    /// proxy is closed and disposed in every case.
    /// </summary>
    private async Task AssignPasswordAsync(string userName, SecureString password)
    {
      this.Export_LogMessage(this, new UserMessageEventArgs(Resources.Text_AssigningPassword));
      DataServerProxy orgDatabase = new DataServerProxy(this.Scope, this.OrgDbPath);
      try
      {
        orgDatabase.Login(this.UserName, this.Password);
        await using (ISecurityContext securityContext = SecurityContextFactory.CreateFromFile(this.OdbxFilePath, ComponentFactory.CurrentScope.BeginLifetimeScope(), false))
        {
          IUser u = await securityContext.GetUserAsync(userName);
          // Gives the security data facade the object id of the logged-in .odb user before
          // anything is saved.
          securityContext.SecurityDataFacade.UserObjectId = orgDatabase.CurrentUserObjectId;
          if (u == null)
          {
            this.Export_LogMessage(this, new UserMessageEventArgs(string.Format(Resources.Text_UserIsBeingCreated1, UserName)));
            // A user created here can change the password and is not forced to change it.
            u = this.Scope.Resolve<IUser>(new NamedParameter("objectId", orgDatabase.CurrentUserObjectId), new NamedParameter("name", orgDatabase.Username), new NamedParameter("isBuiltIn", false));
            u.CanChangePassword = true;
            u.MustChangePassword = false;
            await securityContext.SaveEntityAsync(u);
          }
          await securityContext.ChangePasswordAsync(u, new SecureString(), password, true);
          this.IsPasswordAssigned = true;
          this.Export_LogMessage(this, new UserMessageEventArgs(Resources.Text_AssigningPasswordFinished));
        }
      }
      catch (COMException ex)
      {
        MainViewModel._logger.Error(ex);
        this.Dispatcher?.Invoke(() => this._messageDispatcher.Publish(Resources.Error_OpenOdbFileFailed));
        throw;
      }
      finally
      {
        orgDatabase.Close();
        orgDatabase.Dispose();
      }
    }

    /// <summary>
    /// Copies the dependency-property values on the calling thread, because the background task
    /// cannot read them, then runs a single task. The task runs metadata, design metadata and
    /// documents through one logged-in facade when an .odbx exists, followed by the structure
    /// export. A failure at any point ends the task and is reported as a failed export. With
    /// AutoClose, the application then shuts down in either case.
    /// </summary>
    private async Task InitializeAndRunAsync()
    {
      MainViewModel._logger.Debug(nameof (InitializeAndRunAsync));
      try
      {
        this.ClearLogMessages();
        Settings.Default.Save();
        this.ActiveTabItem = AvailableTabItems.Export;
        bool exportMetadata = this.ExportMetadata;
        bool exportDbStructure = this.ExportDbStructure;
        MetadataExportOptions metadataExportOptions = this.GetMetadataExportOptions();
        string connectionString = this.BuildTargetSqlConnectionString(true);
        string sourceSqlDatabaseName = this.SourceSqlDatabaseName;
        string targetSqlDatabaseName = this.TargetSqlDatabaseName;
        // Design metadata is exported only when the metadata export is on.
        bool exportDesignMetadata = this.ExportMetadata && this.ExportDesignMetadata;
        MetadataExportOptions documentsExportOptions = this.GetDocumentsExportOptions();
        bool exportDocuments = this.ExportDocuments;
        // With UseMySettings, the current option mask is saved before the run.
        if (this.UseMySettings)
        {
          Settings.Default.MySettings = (int) (this.GetMetadataExportOptions() | this.GetDocumentsExportOptions());
          Settings.Default.Save();
        }
        await Task.Run(async () =>
        {
          this.IsRunning = true;
          this.IsSuccess = true;
          using (IMetadataFacade facade = this.Scope.Resolve<IMetadataFacade>())
          {
            // Parses as OdbxFileExists && (a | b | c), so the facade is opened only if an .odbx
            // exists and at least one job that uses it is on.
            if (this.OdbxFileExists && exportMetadata | exportDesignMetadata | exportDocuments)
            {
              facade.InitializeFromFile(this.OdbxFilePath, true);
              facade.Login(new NetworkCredential(this.UserName, this.Password), null);
              if (exportMetadata)
                await this.ExecuteMetadataExportAsync(metadataExportOptions);
              if (exportDesignMetadata)
                await this.ExecuteDesignMetadataExportAsync(metadataExportOptions, facade);
              if (this.OdbxFileExists & exportDocuments)
                await this.ExecuteDocumentsExportAsync(documentsExportOptions, facade);
            }
            if (exportDbStructure)
            {
              this.IsRunning = true;
              // The exact value MakeConsistent plus ForceTableRebuild, built for
              // ExportMakeConsistent with ForceNoReuse, starts a first pass with MakeConsistent
              // alone. InitExportEngine copies ExportOptions, so the options are swapped for that
              // pass and restored before the second.
              if (this.ExportOptions == (ExportOptionsEnum.MakeConsistent | ExportOptionsEnum.ForceTableRebuild))
              {
                MainViewModel._logger.Info("First export run: make database structure consistent before rebuilding all tables.");
                ExportOptionsEnum originalOptions = this.ExportOptions;
                this.ExportOptions = ExportOptionsEnum.MakeConsistent;
                this.InitExportEngine(connectionString, sourceSqlDatabaseName, targetSqlDatabaseName);
                // Unless only the selected scripts should run, every script is selected before
                // each pass.
                if (!this.ExecuteOnlySelectedScripts)
                  MainViewModel.ScriptList.ForEach(script => script.IsSelected = true);
                await this.RunSqlExportAsync();
                this.ExportOptions = originalOptions;
              }
              this.InitExportEngine(connectionString, sourceSqlDatabaseName, targetSqlDatabaseName);
              if (!this.ExecuteOnlySelectedScripts)
                MainViewModel.ScriptList.ForEach(script => script.IsSelected = true);
              await this.RunSqlExportAsync();
            }
            else if (this.ExportEngine != null)
            {
              // Without a structure export, an engine left from an earlier run is disposed.
              this.ExportEngine.Dispose();
              this.ExportEngine = null;
            }
          }
        }, this._cancelationSource.Token);
        this.NotifyExportComplete(true);
      }
      catch (Exception ex)
      {
        MainViewModel._logger.Fatal(ex, "Export FAILED");
        this.NotifyExportComplete(false);
      }
      MainViewModel._logger.Info("Export finished @ " + DateTime.Now.ToLongTimeString());
      if (this.AutoClose)
        Application.Current.Shutdown();
    }

    /// <summary>
    /// Replaces the engine and loads it with this run's values. The source database falls back to
    /// the target name when none is given; for example, source "" and target "Sales" make both
    /// "Sales".
    /// </summary>
    private void InitExportEngine(string connectionString, string sourceSqlDatabaseName, string targetSqlDatabaseName)
    {
      this.InitializeEngine();
      this.ExportEngine.DatabasePath = this.OrgDbPath;
      this.ExportEngine.UserName = this.UserName;
      this.ExportEngine.Password = new NetworkCredential(string.Empty, this.Password).Password;
      this.ExportEngine.ConnectionString = connectionString;
      this.ExportEngine.DestSqlDatabase = targetSqlDatabaseName;
      this.ExportEngine.SourceSqlDatabase = string.IsNullOrEmpty(sourceSqlDatabaseName) ? targetSqlDatabaseName : sourceSqlDatabaseName;
      this.ExportEngine.WriteLogfile = true;
      this.ExportEngine.Options = this.ExportOptions;
    }

    /// <summary>
    /// A version mismatch is only logged, and a cancellation shows a message box; both end the
    /// method normally. Other exceptions are logged and rethrown so that the caller reports a
    /// failure.
    /// </summary>
    private async Task RunSqlExportAsync()
    {
      MainViewModel._logger.Debug(nameof (RunSqlExportAsync));
      try
      {
        MainViewModel._logger.Info("Engine started @ " + DateTime.Now.ToLongTimeString());
        await this.ExportEngine.RunAsync();
      }
      catch (VersionMismatchException)
      {
        MainViewModel._logger.Warn("Version mismatch");
      }
      catch (OperationCanceledException ex)
      {
        MainViewModel._logger.Warn("Operation canceled");
        string message = Resources.Text_OperationCanceled;
        if (!string.IsNullOrEmpty(ex.Message))
          message = message + Environment.NewLine + ex.Message;
        this.Dispatcher?.Invoke(() => this.ShowMessageBox.Raise(new DefaultConfirmation()
        {
          Title = Resources.Title_Application,
          Content = message
        }));
      }
      catch (Exception ex)
      {
        MainViewModel._logger.Fatal(ex, "SQL export FAILED");
        throw;
      }
      MainViewModel._logger.Info("SQL export finished @ " + DateTime.Now.ToLongTimeString());
    }

    /// <summary>
    /// Only a confirmed dialog updates the path. The target database name becomes the file name
    /// without its last four characters, so "Sales.odb" gives "Sales". The OrgDbPath setter also
    /// resets the tests and derives the .odbx path.
    /// </summary>
    private void Execute_SelectDatabaseCommand(object o)
    {
      try
      {
        OpenFileDialog openFileDialog = new OpenFileDialog()
        {
          DefaultExt = ".odb",
          Filter = "braraVio DB (*.odb)|*.odb"
        };
        bool? nullable = openFileDialog.ShowDialog();
        bool flag = true;
        // Same as nullable == true; both false and null return.
        if (!(nullable.GetValueOrDefault() == flag & nullable.HasValue))
          return;
        this.OrgDbPath = openFileDialog.FileName;
        string safeFileName = openFileDialog.SafeFileName;
        this.TargetSqlDatabaseName = safeFileName.Substring(0, safeFileName.Length - 4);
      }
      catch (Exception ex)
      {
        string message = ex.Message + Environment.NewLine + ex.InnerException?.ToString() + Environment.NewLine + ex.StackTrace;
        MainViewModel._logger.Error(ex);
        this.ShowMessageBox.Raise(new DefaultConfirmation()
        {
          Title = Resources.Title_Application,
          Content = message
        });
      }
    }

    /// <summary>
    /// Clears the published status messages on each tab change.
    /// </summary>
    private void Execute_SelectedTabChanged(object parameter)
    {
      Dispatcher?.Invoke(() => this._messageDispatcher.Clear(MessagePrecedence.None));
    }

    /// <summary>
    /// Async void command body. It opens the .odb with the entered credentials. For SQL-table
    /// databases it also copies the server, database and authentication from the database's
    /// connection string into the target settings. It then records the server and export mode,
    /// marks the test as passed and loads the tenants, closing the database in finally. COM errors
    /// with known codes publish a specific warning, and every failure marks the test as failed.
    /// </summary>
    private async void Execute_TestOdbCommand(object parameter)
    {
      MainViewModel._logger.Debug(nameof (Execute_TestOdbCommand));
      this.IsOdbTested = false;
      try
      {
        if (!File.Exists(this.OrgDbPath))
        {
          await this._messageDispatcher.PublishAsync(Resources.Error_FileNotFound, MessagePrecedence.Warning);
          this.IsOdbTestFailed = true;
          return;
        }
        await using (OrgDbController controller = new OrgDbController(this.OrgDbPath, ExportOptionsInternal.Test))
        {
          try
          {
            controller.Open(this.UserName, new NetworkCredential(string.Empty, this.Password).Password);
            this.IsSqlDatabaseType = controller.IsSqlTableType;
            if (this.IsSqlDatabaseType)
            {
              string connectionString = controller.ConnectionStringNoProvider;
              if (connectionString == null)
              {
                MainViewModel._logger.Warn("No connection string found for controller " + this.OrgDbPath);
              }
              else
              {
                SqlConnectionStringBuilder connStr = new SqlConnectionStringBuilder(connectionString);
                if (connStr.ContainsKey("initial catalog"))
                  this.TargetSqlDatabaseName = connStr["initial catalog"].ToString();
                if (connStr.ContainsKey("Data Source"))
                {
                  this.TargetSqlServerMode = SqlServerMode.Network;
                  this.TargetSqlInstanceName = connStr["Data Source"].ToString();
                }
                if (connStr.ContainsKey("Integrated Security"))
                {
                  this.TargetAuthenticationMode = AuthenticationMode.Windows;
                }
                else
                {
                  if (connStr.ContainsKey("User ID") && connStr.ContainsKey("Password"))
                  {
                    this.TargetAuthenticationMode = AuthenticationMode.SqlServer;
                    this.TargetSqlUserId = connStr["User ID"].ToString();
                    SecureString userPassword = new SecureString();
                    string str = connStr["Password"].ToString();
                    // Copies the plain password into a new SecureString one character at a time.
                    for (int index = 0; index < str.Length; ++index)
                    {
                      char c = str[index];
                      userPassword.AppendChar(c);
                    }
                    this.TargetSqlUserPassword = userPassword;
                  }
                }
              }
            }
            // Set after the connection data, so the SQL test and the export mode work with the
            // values copied above.
            this.OrgDbServerMode = controller.IsSqlTableType ? OrgDbServerMode.Sql : OrgDbServerMode.SqlCe;
            this.OnPropertyChanged("IsSqlDatabaseType");
            this.ExtraOptionsMode = this.IsSqlDatabaseType ? ExtraOptions.ExportFromSql : ExtraOptions.ExportFromOdb;
            this.IsOdbTested = true;
            this.IsOdbTestFailed = false;
            // Tenants are loaded while the database is still open; CloseDatabase runs in finally.
            this.InitializeMetadataTenants(controller);
          }
          finally
          {
            controller.CloseDatabase();
          }
          await this._messageDispatcher.PublishAsync(Resources.Text_ConnectionSucceeded);
        }
      }
      catch (COMException ex)
      {
        // Other HResults publish nothing but still mark the test as failed.
        switch (ex.HResult)
        {
          case (int) OrgDbErrorEnum.ORGDB_E_CANTOPENDATABASEFILE:
            await this._messageDispatcher.PublishAsync(Resources.Error_CantOpenOdbFile, MessagePrecedence.Warning);
            break;
          case (int) OrgDbErrorEnum.ORGDB_E_INVALIDUSERNAME:
          case (int) OrgDbErrorEnum.ORGDB_E_WRONGPASSWORD:
            await this._messageDispatcher.PublishAsync(Resources.Error_BadCredentials, MessagePrecedence.Warning);
            break;
          case (int) OrgDbErrorEnum.ORGDB_E_OLDSERVERVERSION:
            await this._messageDispatcher.PublishAsync(Resources.Error_OldServerVersion, MessagePrecedence.Error);
            break;
        }
        this.IsOdbTestFailed = true;
      }
      catch (Exception ex)
      {
        MainViewModel._logger.Error(ex, "Occurred during ODB-Test");
        this.IsOdbTestFailed = true;
      }
    }

    /// <summary>
    /// Builds its own connection string from the instance name and the authentication mode, then
    /// opens and closes a connection. The database name is included only for SQL-table .odb files;
    /// otherwise only the server login is tested. Success and failure each publish a message, and
    /// the flags are set before the first await.
    /// </summary>
    private async void Execute_TestSqlConnection(object parameter)
    {
      SqlConnectionStringBuilder connStrBldr = new SqlConnectionStringBuilder()
      {
        DataSource = this.TargetSqlInstanceName
      };
      switch (this.TargetAuthenticationMode)
      {
        case AuthenticationMode.Windows:
          connStrBldr.IntegratedSecurity = true;
          break;
        case AuthenticationMode.SqlServer:
          connStrBldr.UserID = this.TargetSqlUserId;
          connStrBldr.Password = new NetworkCredential(string.Empty, this.TargetSqlUserPassword).Password;
          break;
      }
      if (this.IsSqlDatabaseType)
        connStrBldr.InitialCatalog = this.TargetSqlDatabaseName;
      try
      {
        using (SqlConnection connection = new SqlConnection(connStrBldr.ToString()))
        {
          connection.Open();
          connection.Close();
          this.IsTargetSqlTestFailed = false;
          this.IsTargetSqlTested = true;
          await this._messageDispatcher.PublishAsync(Resources.Text_ConnectionSucceeded);
        }
      }
      catch (Exception ex)
      {
        this.IsTargetSqlTestFailed = true;
        await this._messageDispatcher.PublishAsync(ex.Message, MessagePrecedence.Warning);
      }
    }

    /// <summary>
    /// Maps one command-line switch to settings. Keys ignore case, and unknown keys are ignored.
    /// Switches without a value, such as autostart, ignore the value. An unsupported exportoption
    /// value shows a message box. exporttype turns on the structure export and leaves the mode
    /// unchanged for any value other than fast, index or full.
    /// </summary>
    private void AssignProperty(string key, string value)
    {
      switch (key.ToLowerInvariant())
      {
        case "exportoption":
          switch (value.ToLowerInvariant())
          {
            case "exportfrombraraviodb":
              this.ExtraOptionsMode = ExtraOptions.ExportFromOdb;
              break;
            case "makeconsistent":
              this.ExtraOptionsMode = ExtraOptions.ExportMakeConsistent;
              break;
            default:
              MessageBox.Show("Nicht unterstützter Parameter von Schalter ExportOption: " + value, Resources.Title_Application, MessageBoxButton.OK, MessageBoxImage.Hand);
              break;
          }
          break;
        case "dropsqldatabase":
          this.DropExistingSqlDb = true;
          break;
        case "odbpath":
          this.OrgDbPath = value;
          break;
        case "odbuser":
          this.UserName = value;
          break;
        case "odbuserpassword":
          // The password is copied into a new SecureString one character at a time.
          this.Password = new SecureString();
          foreach (char c in value)
            this.Password.AppendChar(c);
          break;
        case "sqlserver":
          this.TargetSqlServerMode = SqlServerMode.Network;
          this.TargetSqlInstanceName = value;
          break;
        case "sqldatabase":
          this.TargetSqlDatabaseName = value;
          break;
        case "sqluser":
          this.TargetSqlUserId = value;
          break;
        case "sqlpassword":
          this.TargetSqlUserPassword = new SecureString();
          foreach (char c in value)
            this.TargetSqlUserPassword.AppendChar(c);
          break;
        case "windowsauthentication":
          this.TargetAuthenticationMode = AuthenticationMode.Windows;
          break;
        case "sqlauthentication":
          this.TargetAuthenticationMode = AuthenticationMode.SqlServer;
          break;
        case "autostart":
          this.AutoStart = true;
          break;
        case "autoclose":
          this.AutoClose = true;
          break;
        case "exporttype":
          this.ExportDbStructure = true;
          switch (value.ToLower())
          {
            case "fast":
              this.ExportStructureMode = StructureExportMode.Fast;
              break;
            case "index":
              this.ExportStructureMode = StructureExportMode.ForceReindex;
              break;
            case "full":
              this.ExportStructureMode = StructureExportMode.ForceNoReuse;
              break;
          }
          break;
      }
    }

    /// <summary>
    /// Null or empty gives "". Otherwise it returns the plain text, or one asterisk per character,
    /// so a 6-character password becomes "******".
    /// </summary>
    private static string BuildPassword(SecureString password, bool showPassword)
    {
      if (password == null || password.Length <= 0)
        return "";
      return showPassword ? new NetworkCredential(string.Empty, password).Password : new string('*', password.Length);
    }

    /// <summary>
    /// Reads dependency properties, so the whole build runs synchronously on the dispatcher, which
    /// lets worker threads call it. Example: Local mode, ExpressEdition, database Sales and Windows
    /// authentication give "Data Source=.\SQLEXPRESS;Initial catalog=Sales;Integrated
    /// Security=SSPI;TrustServerCertificate=true". TrustServerCertificate=true is appended unless
    /// the text already contains that word.
    /// </summary>
    private string BuildTargetSqlConnectionString(bool showPassword = false)
    {
      string connectionStr = "Data Source=";

            Dispatcher.Invoke(() =>
            {
                if (TargetSqlServerMode == SqlServerMode.Local)
                {
                    switch (this.TargetSqlServerInstanceMode)
                    {
                        case SqlServerInstanceMode.ExpressEdition:
                            connectionStr += ".\\SQLEXPRESS";
                            break;
                        case SqlServerInstanceMode.StandardInstance:
                            connectionStr += ".\\";
                            break;
                    }
                }
                else if (this.TargetSqlServerMode == SqlServerMode.Network)
                {
                    connectionStr += this.TargetSqlInstanceName;
                }
                connectionStr = connectionStr + ";Initial catalog=" + this.TargetSqlDatabaseName;
                switch (this.TargetAuthenticationMode)
                {
                    case AuthenticationMode.Windows:
                        connectionStr += ";Integrated Security=SSPI";
                        break;
                    case AuthenticationMode.SqlServer:
                        // With showPassword false the password is masked, as in
                        // TargetSqlConnectionStringWithHiddenPassword.
                        connectionStr = connectionStr + ";User ID=" + this.TargetSqlUserId + ";Password=" + BuildPassword(this.TargetSqlUserPassword, showPassword);
                        break;
                }
                if (connectionStr.IndexOf("TrustServerCertificate", StringComparison.InvariantCultureIgnoreCase) == -1)
                {
                    if (!connectionStr.EndsWith(";"))
                        connectionStr += ";";
                    connectionStr += "TrustServerCertificate=true";
                }
            });


            return connectionStr;
    }

    /// <summary>
    /// Takes the Data Source part from the target server mode, instance mode and instance name, but
    /// the credentials from the source authentication settings; no Initial catalog is added. It
    /// runs on the calling thread.
    /// </summary>
    private string BuildSourceSqlConnectionString(bool showPassword = false)
    {
      string connectionStr = "Data Source=";
      if (this.TargetSqlServerMode == SqlServerMode.Local)
      {
        switch (this.TargetSqlServerInstanceMode)
        {
          case SqlServerInstanceMode.ExpressEdition:
            connectionStr += ".\\SQLEXPRESS";
            break;
          case SqlServerInstanceMode.StandardInstance:
            connectionStr += ".\\";
            break;
        }
      }
      else if (this.TargetSqlServerMode == SqlServerMode.Network)
        connectionStr += this.TargetSqlInstanceName;
      switch (this.SourceAuthenticationMode)
      {
        case AuthenticationMode.Windows:
          connectionStr += ";Integrated Security=SSPI";
          break;
        case AuthenticationMode.SqlServer:
          connectionStr = connectionStr + ";User ID=" + this.SourceSqlUserId + ";Password=" + BuildPassword(this.SourceSqlUserPassword, showPassword);
          break;
      }
      if (connectionStr.IndexOf("TrustServerCertificate", StringComparison.InvariantCultureIgnoreCase) == -1)
      {
        if (!connectionStr.EndsWith(";"))
          connectionStr += ";";
        connectionStr += "TrustServerCertificate=true";
      }
      return connectionStr;
    }

    /// <summary>
    /// Rebuilds the engine flags from the export mode and the checkboxes, and resets
    /// ExecuteOnlySelectedScripts. For example, ExportFromSql with drop and missing objects gives
    /// ExportFromSql | DeleteExisting | ExportMissingObjects. ExportMakeConsistent with
    /// ForceNoReuse gives MakeConsistent | ForceTableRebuild, which InitializeAndRunAsync runs in
    /// two passes. Only ExportMakeConsistent uses the structure mode, and ExecuteScriptsOnly
    /// ignores the checkboxes.
    /// </summary>
    private void BuildExportOptions()
    {
      this.ExecuteOnlySelectedScripts = false;
      switch (this.ExtraOptionsMode)
      {
        case ExtraOptions.ExportFromOdb:
          this.ExportOptions = ExportOptionsEnum.ExportFromOdb;
          if (this.DropExistingSqlDb)
            this.ExportOptions |= ExportOptionsEnum.DeleteExisting;
          break;
        case ExtraOptions.ExportFromSql:
          this.ExportOptions = ExportOptionsEnum.ExportFromSql;
          if (this.DropExistingSqlDb)
            this.ExportOptions |= ExportOptionsEnum.DeleteExisting;
          if (this.ExportMissingObjects)
            this.ExportOptions |= ExportOptionsEnum.ExportMissingObjects;
          break;
        case ExtraOptions.ExportMakeConsistent:
          this.ExportOptions = ExportOptionsEnum.MakeConsistent;
          switch (this.ExportStructureMode)
          {
            case StructureExportMode.ForceReindex:
              this.ExportOptions |= ExportOptionsEnum.ForceIndex;
              break;
            case StructureExportMode.ForceNoReuse:
              this.ExportOptions |= ExportOptionsEnum.ForceTableRebuild;
              break;
          }
          break;
        case ExtraOptions.ExportStructureOnly:
          this.ExportOptions = ExportOptionsEnum.StructureOnly;
          if (this.DropExistingSqlDb)
            this.ExportOptions |= ExportOptionsEnum.DeleteExisting;
          break;
        case ExtraOptions.ExecuteScriptsOnly:
          this.ExportOptions = ExportOptionsEnum.ExecuteScriptsOnly;
          break;
      }
    }

    /// <summary>
    /// Splits each argument at its first '=' into key and value; without '=', the whole text is the
    /// key and the value is empty. Every '/' is removed before splitting, including any inside the
    /// value, so "/sqlserver=srv\inst" gives key "sqlserver" and value "srv\inst".
    /// </summary>
    private void HandleArguments(string[] args)
    {
      for (int index = 0; index < args.Length; ++index)
      {
        string key;
        string str = string.Empty;
        string s = args[index].Replace("/", string.Empty);
        if (s.Contains("="))
        {
          key = s.Substring(0, s.IndexOf('='));
          str = s.Substring(s.IndexOf('=') + 1, s.Length - s.IndexOf('=') - 1);
        }
        else
          key = s;
        this.AssignProperty(key, str);
      }
    }

    /// <summary>
    /// Disposes any earlier engine before creating a new Engine70.
    /// </summary>
    private void InitializeEngine()
    {
      if (this.ExportEngine != null)
      {
        this.ExportEngine.Dispose();
        this.ExportEngine = null;
      }
      this.InitializeEngine(new Engine70());
    }

    /// <summary>
    /// Attaches the log and table-status handlers to the given engine and logs its start. Memory is
    /// reported in millions of bytes, so 52,000,000 bytes show as 52 MB.
    /// </summary>
    private void InitializeEngine(Engine70 exportEngine)
    {
      this.ExportEngine = exportEngine;
      this.ExportEngine.UserMessage += new EventHandler<UserMessageEventArgs>(this.Export_LogMessage);
      this.ExportEngine.TableExportStatus += new EventHandler<TableExportEventArgs>(this.ExportEngineOnTableExportStatus);
      this.Export_LogMessage(this, new UserMessageEventArgs(DateTime.Now.ToString(CultureInfo.CurrentCulture) + " - " + Resources.Text_Initialized));
      MainViewModel._logger.Info(string.Format("Engine initialized @ {0} (memory={1} MB)", DateTime.Now.ToLongTimeString(), GC.GetTotalMemory(false) / 1000000.0));
    }

    /// <summary>
    /// Runs on the dispatcher because it changes progress properties and TableExportItems. Init
    /// resets the bar to 0 of ExpectedCount. A table with rows is added as an item when its count
    /// arrives, while a table with 0 rows counts as done at once. Perform updates the item's
    /// current count, and a completed table counts as done and its item is removed. Example: Init
    /// with 3, table A with 0 rows, table B with 10 rows; after A the bar shows 1 of 3, after B
    /// completes 2 of 3.
    /// </summary>
    private void ExportEngineOnTableExportStatus(object sender, TableExportEventArgs args)
    {
      Dispatcher?.Invoke(() =>
      {
        switch (args.Action)
        {
          case TableExportEventAction.TableExportInit:
            this.TotalProgressCurrent = 0;
            this.TotalProgressExpected = args.ExpectedCount;
            this.IsTotalProgressVisible = true;
            break;
          case TableExportEventAction.TableExportTableTypeExportCompleted:
            ++this.TotalProgressCurrent;
            TableExportItem tableExportItem1 = this.TableExportItems.FirstOrDefault<TableExportItem>(p => p.TableObjectId == args.TableObjectId);
            if (tableExportItem1 != null)
            {
              this.TableExportItems.Remove(tableExportItem1);
              break;
            }
            // A missing item is only logged, so the export continues.
            MainViewModel._logger.Warn("Export item for table '" + args.TableObjectId.ToStringWithoutBraces() + "' could not be removed: table does not exist in TableExportItems collection");
            break;
          case TableExportEventAction.TableExportCountAvailable:
            MainViewModel._logger.Info("Adding table export updater for table '" + args.TableObjectId.ToStringWithoutBraces() + "'");
            if (args.ExpectedCount == 0)
            {
              ++this.TotalProgressCurrent;
              break;
            }
            this.TableExportItems.Add(new TableExportItem(args.TableObjectId, args.TableName, args.ExpectedCount));
            break;
          case TableExportEventAction.TableExportPerform:
            TableExportItem tableExportItem2 = this.TableExportItems.FirstOrDefault<TableExportItem>(p => p.TableObjectId == args.TableObjectId);
            if (tableExportItem2 != null)
            {
              tableExportItem2.CurrentCount = args.CurrentCount;
              break;
            }
            MainViewModel._logger.Warn("Export status for table '" + args.TableObjectId.ToStringWithoutBraces() + "' could not be propagated: table does not exist in TableExportItems collection");
            break;
          case TableExportEventAction.TableExportCompleted:
            this.IsTotalProgressVisible = false;
            break;
        }
      });
    }

    /// <summary>
    /// Only queues the message. It may be called from worker threads, and the timer moves the
    /// message onto the UI.
    /// </summary>
    private void Export_LogMessage(object sender, UserMessageEventArgs args)
    {
      this._messageQueue.Enqueue(args);
    }

    /// <summary>
    /// Stops the timer, then empties the queue into the log text on the dispatcher at Background
    /// priority and raises one change notification. It then re-arms the timer for a single tick 300
    /// ms later. Once closing has been requested, emptying stops and appended text is not
    /// announced. The catch blocks ignore a TaskCanceledException from the dispatcher call and a
    /// timer that has already been disposed.
    /// </summary>
    private void LogMessagesTimer_Callback(object state)
    {
      try
      {
        this._messageTimer?.Change(-1, -1);
        this._messageCancelationToken = this._cancelationSource.Token;
        Dispatcher?.Invoke(() =>
        {
          if (this._messageCancelationToken.IsCancellationRequested)
            return;
          while (this._messageQueue.Count > 0)
          {
            UserMessageEventArgs userMessageEventArgs = this._messageQueue.Dequeue();
            // Null entries are skipped.
            if (userMessageEventArgs != null)
            {
              if (this._messageCancelationToken.IsCancellationRequested)
                return;
              this._messageBuilder.AppendLine(userMessageEventArgs.Message);
            }
          }
          if (this._messageCancelationToken.IsCancellationRequested)
            return;
          this.OnPropertyChanged("LogMessages");
        }, System.Windows.Threading.DispatcherPriority.Background, this._messageCancelationToken);
      }
      catch (TaskCanceledException)
      {
      }
      try
      {
        this._messageTimer?.Change(300, -1);
      }
      catch (ObjectDisposedException)
      {
      }
    }

    /// <summary>
    /// Called before each run so the log starts empty; messages still waiting in the queue are
    /// appended afterwards.
    /// </summary>
    private void ClearLogMessages()
    {
      lock (this._messageGuard)
        this._messageBuilder.Clear();
    }

    /// <summary>
    /// Created on first use and then reused for the life of the view model.
    /// </summary>
    private ILifetimeScope Scope
    {
      get => this._scope ?? (this._scope = ComponentFactory.CurrentScope.BeginLifetimeScope());
    }

    /// <summary>
    /// Runs the network lookup on a worker thread and changes _serverInfo only through the
    /// application dispatcher. While SqlDataSourceEnumerator searches, the list shows the current
    /// instance name and a waiting row; the waiting row is removed when the search returns. Rows
    /// without a version are skipped. Later calls return the cached list unless forceClear is set.
    /// </summary>
    private async Task<ObservableCollection<ServerInstanceInfo>> EnumerateServers(bool forceClear)
    {
      return this._executedFromDatabase ? null : await Task.Run<ObservableCollection<ServerInstanceInfo>>(() =>
      {
        if (this._isServersInitialized && !forceClear)
          return this._serverInfo;
        Application.Current.Dispatcher?.Invoke(() => this._serverInfo.Clear());
        Application.Current.Dispatcher?.Invoke(() => this._serverInfo.Add(new ServerInstanceInfo()
        {
          ServerName = this.TargetSqlInstanceName
        }));
        Application.Current.Dispatcher?.Invoke(() => this._serverInfo.Add(new ServerInstanceInfo()
        {
          Info = "Bitte warten, die Suche läuft..."
        }));
        DataTable dataSources = SqlDataSourceEnumerator.Instance.GetDataSources();
        Application.Current.Dispatcher?.Invoke(() => this._serverInfo.RemoveAt(this._serverInfo.Count - 1));
        foreach (DataRow row in (InternalDataCollectionBase) dataSources.Rows)
        {
          string version = row["Version"].ToString();
          if (!string.IsNullOrEmpty(version))
          {
            ServerInstanceInfo serverInfo = new ServerInstanceInfo()
            {
              ServerName = row["ServerName"].ToString(),
              InstanceName = row["InstanceName"].ToString(),
              Version = version
            };
            Application.Current.Dispatcher?.Invoke(() => this._serverInfo.Add(serverInfo));
          }
        }
        this._isServersInitialized = true;
        return this._serverInfo;
      });
    }

    /// <summary>
    /// Shared callback for all target connection properties. It re-announces both connection
    /// strings and clears the SQL test flags, so Next and Run require a new test.
    /// </summary>
    private static void TargetSqlConnectionChanged(
      DependencyObject sender,
      DependencyPropertyChangedEventArgs args)
    {
      MainViewModel mainViewModel = sender as MainViewModel;
      if (mainViewModel == null)
        return;
      mainViewModel.OnPropertyChanged("TargetSqlConnectionString");
      mainViewModel.OnPropertyChanged("TargetSqlConnectionStringWithHiddenPassword");
      mainViewModel.IsTargetSqlTestFailed = false;
      mainViewModel.IsTargetSqlTested = false;
      (mainViewModel.RunCommand as AsyncCommand)?.OnCanExecuteChanged();
    }

    /// <summary>
    /// When set, InitializeAndRunAsync saves the option mask before the run.
    /// </summary>
    public bool UseMySettings { get; set; }

    public MetadataExportOptions UseMySettingsValue { get; set; }

    public static readonly DependencyProperty SubProgressCurrentProperty = DependencyProperty.Register(nameof (SubProgressCurrent), typeof (int), typeof (MainViewModel), new PropertyMetadata(0));
    public int SubProgressCurrent
    {
      get => (int) this.GetValue(MainViewModel.SubProgressCurrentProperty);
      set => this.SetValue(MainViewModel.SubProgressCurrentProperty, value);
    }

    public static readonly DependencyProperty SubProgressExpectedProperty = DependencyProperty.Register(nameof (SubProgressExpected), typeof (int), typeof (MainViewModel), new PropertyMetadata(0));
    public int SubProgressExpected
    {
      get => (int) this.GetValue(MainViewModel.SubProgressExpectedProperty);
      set => this.SetValue(MainViewModel.SubProgressExpectedProperty, value);
    }

    /// <summary>
    /// Both headers start with the exporting-tables text until a ProgressControl event replaces
    /// them.
    /// </summary>
    public static readonly DependencyProperty SubProgressHeaderProperty = DependencyProperty.Register(nameof (SubProgressHeader), typeof (string), typeof (MainViewModel), new PropertyMetadata(Resources.Text_ExportingTables));
    public string SubProgressHeader
    {
      get => (string) this.GetValue(MainViewModel.SubProgressHeaderProperty);
      set => this.SetValue(MainViewModel.SubProgressHeaderProperty, value);
    }

    public static readonly DependencyProperty TotalProgressCurrentProperty = DependencyProperty.Register(nameof (TotalProgressCurrent), typeof (int), typeof (MainViewModel), new PropertyMetadata(0));
    public int TotalProgressCurrent
    {
      get => (int) this.GetValue(MainViewModel.TotalProgressCurrentProperty);
      set => this.SetValue(MainViewModel.TotalProgressCurrentProperty, value);
    }

    public static readonly DependencyProperty TotalProgressExpectedProperty = DependencyProperty.Register(nameof (TotalProgressExpected), typeof (int), typeof (MainViewModel), new PropertyMetadata(0));
    public int TotalProgressExpected
    {
      get => (int) this.GetValue(MainViewModel.TotalProgressExpectedProperty);
      set => this.SetValue(MainViewModel.TotalProgressExpectedProperty, value);
    }

    public static readonly DependencyProperty TotalProgressHeaderProperty = DependencyProperty.Register(nameof (TotalProgressHeader), typeof (string), typeof (MainViewModel), new PropertyMetadata(Resources.Text_ExportingTables));
    public string TotalProgressHeader
    {
      get => (string) this.GetValue(MainViewModel.TotalProgressHeaderProperty);
      set => this.SetValue(MainViewModel.TotalProgressHeaderProperty, value);
    }

    /// <summary>
    /// Connects each command to its handler and guard; RunCommand and ExportDocumentCommand are
    /// AsyncCommands, the rest are RelayCommands. The log timer starts at once with a 300 ms
    /// period, which its callback turns into single ticks. The SQL Server search then starts in the
    /// background.
    /// </summary>
    public MainViewModel()
    {
      this.CloseCommand = new RelayCommand(new Action<object>(this.Execute_CloseCommand));
      this.InfoCommand = new RelayCommand(new Action<object>(this.Execute_InfoCommand));
      this.MoveNextCommand = new RelayCommand(new Action<object>(this.Execute_MoveNextCommand), new Func<object, bool>(this.CanExecute_MoveNextCommand));
      this.MovePreviousCommand = new RelayCommand(new Action<object>(this.Execute_MovePreviousCommand), o => this.ActiveTabItem > AvailableTabItems.OrgDatabase);
      this.RunCommand = new AsyncCommand(o => this.Execute_RunCommand(o), p => this.CanExecute_RunCommand(p));
      this.SelectDatabaseCommand = new RelayCommand(new Action<object>(this.Execute_SelectDatabaseCommand));
      this.SelectedTabChanged = new RelayCommand(new Action<object>(this.Execute_SelectedTabChanged));
      this.ShowPasswordInfo = new RelayCommand(new Action<object>(this.Execute_ShowPasswordInfo));
      this.TestOdbCommand = new RelayCommand(new Action<object>(this.Execute_TestOdbCommand), o => !string.IsNullOrEmpty(this.OrgDbPath) && !string.IsNullOrEmpty(this.UserName));
      this.TestSqlConnection = new RelayCommand(new Action<object>(this.Execute_TestSqlConnection));
      this.ExportDocumentCommand = new AsyncCommand(o => this.ExecuteSelectDocumentCommandAsync(o), p => this.CanExecuteExportDocumentCommand(p));
      this.ShowInfoBox = new InteractionRequest<IConfirmation>();
      this.ShowMessageBox = new InteractionRequest<IConfirmation>();
      this.ShowPasswordInfoBox = new InteractionRequest<IConfirmation>();
      this._cancelationSource = new CancellationTokenSource();
      this._messageTimer = new Timer(new TimerCallback(this.LogMessagesTimer_Callback), null, 0, 300);
      if (this._executedFromDatabase)
        return;
      Task.Run<ObservableCollection<ServerInstanceInfo>>(() => this.EnumerateServers(false));
    }

    /// <summary>
    /// The flag is assigned only after the parameterless constructor has finished.
    /// </summary>
    public MainViewModel(bool executedFromDatabase)
      : this()
    {
      this._executedFromDatabase = executedFromDatabase;
    }
  }
}
