/*
 * Exports design data from a source database, opened through a COM-style Application object, by
 * running up to four exporters in a fixed order: fonts, layout frames, workspaces, then workspace
 * groups. The MetadataOptions flags decide which of them run. Each exporter gets the metadata
 * context's connection string and the shared SourceApplication, and this controller's handlers
 * turn the exporter events into user messages and progress updates. SourceDatabasePath, UserName
 * and Password must be set before RunAsync, because OpenSourceDatabase reads them. The application
 * is closed and released in RunAsync's finally block, when the process exits, or on Dispose.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Threading.Tasks;
using log4net;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Interop;
using braraVio.Core.DesigndataExport.Controller;
using braraVio.Core.Exporter;
using braraVio.Core.Exporter.ComponentModel;
using braraVio.Core.MetadataExport.Controller;
using braraVio.Core.Resources;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Interop.Data;
using braraVio.Metadata.Contracts;
using braraVio.SqlExport.Engine.ComponentModel;
using braraVio.SqlExport.Engine.Controllers;
using braraVio.SqlExport.Engine.Properties;

namespace braraVio.SqlExport.Engine
{
    /// <summary>
    /// Derives from ControllerBase, which supplies MetadataOptions, OnUserMessage and the progress
    /// notifications used throughout.
    /// </summary>
    public class DesignDataExport : ControllerBase
    {
        /// <summary>
        /// One static logger is shared by all instances and exposed to the base class through the
        /// Logger override.
        /// </summary>
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(DesignDataExport));

        /// <summary>
        /// Reads the file version of the executing assembly on each access, and RunAsync prints it
        /// in the start banner.
        /// </summary>
        public static string FileVersion => FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;

        protected override ILog Logger => _logger;

        public string OdbxFilePath { get; set; }

        public Application SourceApplication
        {
            get { return _sourceApplication; }
            // Assigning a value, including null, first quits the current application if it
            // implements _Application and releases its wrapper, so OpenSourceDatabase can replace
            // an earlier instance without leaving it running.
            set
            {
                (_sourceApplication as _Application)?.Quit();
                _sourceApplication.ReleaseIfComObject(false);

                _sourceApplication = value;
            }
        }

        public string SourceDatabasePath { get; set; }

        public string Password { get; set; }

        public string UserName { get; set; }

        /// <summary>
        /// Opening, exporting and closing happen in one pass. A cancellation is logged and reported
        /// as a warning, and the method then completes normally. Any other exception is logged,
        /// reported with its HResult and rethrown. CloseSourceDatabase runs in every case, even
        /// when opening the database failed.
        /// </summary>
        public async Task RunAsync(IMetadataFacade facade)
        {
            OnUserMessage($@"{Resources.Text_Start}: {DateTime.Now}");
            OnUserMessage(Resources.Text_SqlExportVersion + @" " + FileVersion);
            OnUserMessage(string.Empty);

            try
            {
                OpenSourceDatabase();

                // With MetadataOptions = LayoutFonts | Verbose, masking with LayoutFonts gives
                // LayoutFonts, so fonts are exported, while the LayoutFrames check gives zero and
                // that step is skipped.
                if ((MetadataOptions & MetadataExportOptions.LayoutFonts) == MetadataExportOptions.LayoutFonts)
                    await ExportLayoutFontsAsync(facade);

                // Runs a full collection between exporters, so unreferenced objects left by the
                // previous step can be reclaimed before the next one starts.
                GC.Collect();

                if ((MetadataOptions & MetadataExportOptions.LayoutFrames) == MetadataExportOptions.LayoutFrames)
                    await ExportLayoutFramesAsync(facade);

                GC.Collect();

                // Workspaces are exported before workspace groups, whatever order the private
                // methods appear in below.
                if ((MetadataOptions & MetadataExportOptions.LayoutWorkspaces) == MetadataExportOptions.LayoutWorkspaces)
                    await ExportWorkspacesAsync(facade);

                GC.Collect();

                if ((MetadataOptions & MetadataExportOptions.LayoutWorkspaceGroups) ==
                    MetadataExportOptions.LayoutWorkspaceGroups)
                    await ExportWorkspaceGroupsAsync(facade);

                // Waits for finalizers queued by the collections above before the finally block
                // closes the source database.
                GC.WaitForPendingFinalizers();
            }
            catch (OperationCanceledException ex)
            {
                _logger.Error(ex);
                OnUserMessage(Resources.Text_ExportIsBeingCanceled, UserMessageSeverity.Warning);
            }
            catch (Exception ex)
            {
                _logger.Error(ex);

                OnUserMessage(string.Empty);
                OnUserMessage(Resources.Text_ErrorOccuredOnExport, UserMessageSeverity.Warning);

                OnErrorMessage(ex);
                // A bare throw keeps the original stack trace for the caller.
                throw;
            }
            finally
            {
                CloseSourceDatabase();
            }
        }

        /// <summary>
        /// Calls base.Dispose on every call, but the _isDisposed guard limits the application
        /// cleanup to the first call with disposing true. The application is closed, quit, released
        /// and nulled, the same steps as CloseSourceDatabase.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);

            if (_isDisposed)
                return;

            if (disposing)
            {
                _sourceApplication?.Database?.Close();
                _sourceApplication?.Quit();
                _sourceApplication.ReleaseIfComObject(false);
                _sourceApplication = null;
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Masks the incoming options down to the listed subset, so any flag outside it is cleared
        /// before RunAsync checks it. For example, LayoutFonts plus a flag not in the list leaves
        /// only LayoutFonts.
        /// </summary>
        public DesignDataExport(MetadataExportOptions options)
            : base(options)
        {
            MetadataOptions = options &
                               (MetadataExportOptions.LayoutFonts | MetadataExportOptions.LayoutFrames |
                                MetadataExportOptions.LayoutSymbols | MetadataExportOptions.LayoutWorkspaces |
                                MetadataExportOptions.LayoutWorkspaceGroups | MetadataExportOptions.UserMacros |
                                MetadataExportOptions.Verbose);
        }

        /// <summary>
        /// Unsubscribes from ProcessExit first, so a later process exit does not run this cleanup a
        /// second time. Failures while closing or quitting are logged rather than thrown. The
        /// finally block still releases the wrapper and nulls the field, so later calls and Dispose
        /// find nothing left to close.
        /// </summary>
        private void CloseSourceDatabase()
        {
            try
            {
                AppDomain.CurrentDomain.ProcessExit -= CurrentDomainOnProcessExit;
                (_sourceApplication as _Application)?.Database?.Close();
                (_sourceApplication as _Application)?.Quit();
            }
            catch (Exception ex)
            {
                _logger.Error(ex, "FAILED closing the Source Application");
            }
            finally
            {
                _sourceApplication.ReleaseIfComObject(true);
                _sourceApplication = null;
            }
        }

        /// <summary>
        /// Verbose adds the per-entry handlers, while the entity and progress handlers are always
        /// attached. The finally block detaches all of them before the await using disposes the
        /// exporter at the end of the method.
        /// </summary>
        private async Task ExportLayoutFontsAsync(IMetadataFacade facade)
        {
            var isVerbose = (MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose;

            await using var exporter = new FontExporter(facade.MetadataContext.ConnectionString, SourceApplication);

            try
            {
                if (isVerbose)
                {
                    exporter.EntryExecuted += ExporterOnEntryExecuted;
                    exporter.EntryExecuting += ExporterOnEntryExecuting;
                }

                exporter.EntityExecuted += ExporterOnEntityExecuted;
                exporter.EntityExecuting += ExporterOnEntityExecuting;
                exporter.NotifyProgress += ExporterOnNotifyProgress;

                OnProgressControl(ProgressControlAction.Control, Core.Resources.Properties.Resources.Header_ExportingFonts);

                await exporter.ExecuteAsync();
            }
            finally
            {
                OnProgressControl(ProgressControlAction.Dispose, string.Empty);

                if (isVerbose)
                {
                    exporter.EntryExecuted -= ExporterOnEntryExecuted;
                    exporter.EntryExecuting -= ExporterOnEntryExecuting;
                }
                exporter.EntityExecuted -= ExporterOnEntityExecuted;
                exporter.EntityExecuting -= ExporterOnEntityExecuting;
                exporter.NotifyProgress -= ExporterOnNotifyProgress;
            }
        }

        /// <summary>
        /// Follows the same pattern as the fonts export, and also forwards the exporter's
        /// sub-progress notifications and sub-progress control.
        /// </summary>
        private async Task ExportLayoutFramesAsync(IMetadataFacade facade)
        {
            var isVerbose = (MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose;

            await using var exporter = new TableLayoutExporter(facade.MetadataContext.ConnectionString, SourceApplication);

            try
            {
                if (isVerbose)
                {
                    exporter.EntryExecuted += ExporterOnEntryExecuted;
                    exporter.EntryExecuting += ExporterOnEntryExecuting;
                }
                exporter.EntityExecuted += ExporterOnEntityExecuted;
                exporter.EntityExecuting += ExporterOnEntityExecuting;
                exporter.NotifyProgress += ExporterOnNotifyProgress;
                exporter.NotifySubProgress += ExporterNotifySubProgress;
                exporter.ControlSubProgress += ExporterControlSubProgress;

                // The header announces layout controls, while entity messages for ILayoutFrame
                // report layout frames.
                OnProgressControl(ProgressControlAction.Control, Core.Resources.Properties.Resources.Header_ExportingLayoutControls);

                await exporter.ExecuteAsync();
            }
            finally
            {
                OnProgressControl(ProgressControlAction.Dispose, string.Empty);

                if (isVerbose)
                {
                    exporter.EntryExecuted -= ExporterOnEntryExecuted;
                    exporter.EntryExecuting -= ExporterOnEntryExecuting;
                }
                exporter.EntityExecuted -= ExporterOnEntityExecuted;
                exporter.EntityExecuting -= ExporterOnEntityExecuting;
                exporter.NotifyProgress -= ExporterOnNotifyProgress;
                exporter.NotifySubProgress -= ExporterNotifySubProgress;
                exporter.ControlSubProgress -= ExporterControlSubProgress;
            }
        }

        /// <summary>
        /// Follows the same pattern as the layout frame export, and shows the same
        /// Header_Workspaces header as the workspace export.
        /// </summary>
        private async Task ExportWorkspaceGroupsAsync(IMetadataFacade facade)
        {
            var isVerbose = (MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose;

            await using var exporter = new WorkspaceGroupExporter(facade.MetadataContext.ConnectionString, SourceApplication);

            try
            {
                if (isVerbose)
                {
                    exporter.EntryExecuted += ExporterOnEntryExecuted;
                    exporter.EntryExecuting += ExporterOnEntryExecuting;
                }

                exporter.EntityExecuted += ExporterOnEntityExecuted;
                exporter.EntityExecuting += ExporterOnEntityExecuting;
                exporter.NotifyProgress += ExporterOnNotifyProgress;
                exporter.NotifySubProgress += ExporterNotifySubProgress;
                exporter.ControlSubProgress += ExporterControlSubProgress;

                OnProgressControl(ProgressControlAction.Control, Core.Resources.Properties.Resources.Header_Workspaces);

                await exporter.ExecuteAsync();
             }
            finally
            {
                OnProgressControl(ProgressControlAction.Dispose, string.Empty);

                if (isVerbose)
                {
                    exporter.EntryExecuted -= ExporterOnEntryExecuted;
                    exporter.EntryExecuting -= ExporterOnEntryExecuting;
                }
                exporter.EntityExecuted -= ExporterOnEntityExecuted;
                exporter.EntityExecuting -= ExporterOnEntityExecuting;
                exporter.NotifyProgress -= ExporterOnNotifyProgress;
                exporter.NotifySubProgress -= ExporterNotifySubProgress;
                exporter.ControlSubProgress -= ExporterControlSubProgress;
            }
        }

        /// <summary>
        /// Follows the same pattern as the workspace group export. RunAsync calls this before
        /// ExportWorkspaceGroupsAsync.
        /// </summary>
        private async Task ExportWorkspacesAsync(IMetadataFacade facade)
        {
            var isVerbose = ((MetadataOptions & MetadataExportOptions.Verbose) == MetadataExportOptions.Verbose);

            await using var exporter = new WorkspaceExporter(facade.MetadataContext.ConnectionString, SourceApplication);

            try
            {
                if (isVerbose)
                {
                    exporter.EntryExecuted += ExporterOnEntryExecuted;
                    exporter.EntryExecuting += ExporterOnEntryExecuting;
                }
                exporter.EntityExecuted += ExporterOnEntityExecuted;
                exporter.EntityExecuting += ExporterOnEntityExecuting;
                exporter.NotifyProgress += ExporterOnNotifyProgress;
                exporter.NotifySubProgress += ExporterNotifySubProgress;
                exporter.ControlSubProgress += ExporterControlSubProgress;

                OnProgressControl(ProgressControlAction.Control, Core.Resources.Properties.Resources.Header_Workspaces);

                await exporter.ExecuteAsync();
            }
            finally
            {
                OnProgressControl(ProgressControlAction.Dispose, string.Empty);

                if (isVerbose)
                {
                    exporter.EntryExecuted -= ExporterOnEntryExecuted;
                    exporter.EntryExecuting -= ExporterOnEntryExecuting;
                }
                exporter.EntityExecuted -= ExporterOnEntityExecuted;
                exporter.EntityExecuting -= ExporterOnEntityExecuting;
                exporter.NotifyProgress -= ExporterOnNotifyProgress;
                exporter.NotifySubProgress -= ExporterNotifySubProgress;
                exporter.ControlSubProgress -= ExporterControlSubProgress;
            }
        }

        /// <summary>
        /// Passes the exporter's control of its nested progress section straight on to the
        /// controller's listeners.
        /// </summary>
        private void ExporterControlSubProgress(object sender, ProgressControlEventArgs args)
        {
            OnSubProgressControl(args);
        }

        /// <summary>
        /// Forwards nested progress values unchanged.
        /// </summary>
        private void ExporterNotifySubProgress(object sender, ProgressEventArgs args)
        {
            OnNotifySubProgress(args);
        }

        /// <summary>
        /// Forwards top-level progress values unchanged.
        /// </summary>
        private void ExporterOnNotifyProgress(object sender, ProgressEventArgs args)
        {
            OnNotifyProgress(args);
        }

        /// <summary>
        /// Reports the HResult twice. The first line shows it as eight hex digits, so -2147467259
        /// appears as 80004005, and the third line shows it in decimal.
        /// </summary>
        private void OnErrorMessage(Exception ex)
        {
            OnUserMessage(string.Format("{0} {1:x8}", Resources.Text_Error, ex.HResult), UserMessageSeverity.Warning);
            OnUserMessage($"{Resources.Text_ErrorDescription}: {ex.Message}", UserMessageSeverity.Warning);
            OnUserMessage($"{Resources.Text_ErrorMessage}: {ex.HResult}");
        }

        /// <summary>
        /// Hooks ProcessExit before creating the application, so the database is closed even if the
        /// process ends during the export. Assigning through the SourceApplication setter quits and
        /// releases any earlier instance. Only the path and user name are echoed, not the password.
        /// </summary>
        private void OpenSourceDatabase()
        {
            OnUserMessage(Resources.Text_OrgDbOpenSource, UserMessageSeverity.Info);
            AppDomain.CurrentDomain.ProcessExit += CurrentDomainOnProcessExit;
            SourceApplication = new ApplicationClass();
            SourceApplication.OpenDatabase(SourceDatabasePath, UserName, Password);
            OnUserMessage($"{Resources.Text_Path}: {SourceDatabasePath}");
            OnUserMessage($"{Resources.Text_Username}: {UserName}");
            OnUserMessage(string.Empty);
        }

        /// <summary>
        /// Runs the same close and release path as the end of RunAsync when the process exits.
        /// </summary>
        private void CurrentDomainOnProcessExit(object sender, EventArgs e)
        {
            CloseSourceDatabase();
        }

        /// <summary>
        /// Chooses the message by the simple name of the exported interface type. For example, Type
        /// IWorkspace with Count 12 produces the workspaces-exported text with 12. Any other name,
        /// such as ILayoutFont, uses the generic text, which includes both the count and the type
        /// name.
        /// </summary>
        private void ExporterOnEntityExecuted(object sender, ExportEventArgs args)
        {
            switch (args.Type.Name)
            {
                case @"ILayoutFrame":
                    OnUserMessage(string.Format(Resources.Text_ExportedLayoutFrames1, args.Count));
                    break;
                case @"IWorkspace":
                    OnUserMessage(string.Format(Resources.Text_WorkspacesExported1, args.Count));
                    break;
                case @"IWorkspaceGroup":
                    OnUserMessage(string.Format(Resources.Text_WorkspaceGroupsExported1, args.Count));
                    break;
                default:
                    OnUserMessage(string.Format(Resources.Text_ExportedDefaultElements2, args.Count, args.Type.Name));
                    break;
            }
        }

        /// <summary>
        /// Mirrors ExporterOnEntityExecuted with the "exporting" texts, sent before an entity set
        /// is written.
        /// </summary>
        private void ExporterOnEntityExecuting(object sender, ExportEventArgs args)
        {
            switch (args.Type.Name)
            {
                case @"ILayoutFrame":
                    OnUserMessage(string.Format(Resources.Text_ExportingLayoutFrames1, args.Count));
                    break;
                case @"IWorkspace":
                    OnUserMessage(string.Format(Resources.Text_WorkspacesExporting1, args.Count));
                    break;
                case @"IWorkspaceGroup":
                    OnUserMessage(string.Format(Resources.Text_WorkspaceGroupsExporting1, args.Count));
                    break;
                default:
                    OnUserMessage(string.Format(Resources.Text_ExportingDefaultElements2, args.Count, args.Type.Name));
                    break;
            }
        }

        /// <summary>
        /// Attached only in verbose mode. Font entries are reported by their own Name, while every
        /// other entry is reported only by its type name.
        /// </summary>
        private void ExporterOnEntryExecuted(object sender, ExportEventArgs args)
        {
            if (args.Type.Name == @"ILayoutFont")
                OnUserMessage(string.Format(Resources.Text_ExportedFont1, args.Name));
            else
                OnUserMessage(string.Format(Resources.Text_ExportedDefaultEntry1, args.Type.Name));
        }

        /// <summary>
        /// Mirrors ExporterOnEntryExecuted with the "exporting" texts, sent before each entry is
        /// written.
        /// </summary>
        private void ExporterOnEntryExecuting(object sender, ExportEventArgs args)
        {
            if (args.Type.Name == @"ILayoutFont")
                OnUserMessage(string.Format(Resources.Text_ExportingFont1, args.Name));
            else
                OnUserMessage(string.Format(Resources.Text_ExportingDefaultEntry1, args.Type.Name));
        }

        /// <summary>
        /// Backing field for SourceApplication. OpenSourceDatabase sets it, and CloseSourceDatabase
        /// and Dispose reset it to null.
        /// </summary>
        private Application _sourceApplication;

        /// <summary>
        /// Set after the first Dispose pass, so the application cleanup is not repeated.
        /// </summary>
        private bool _isDisposed;
    }
}
