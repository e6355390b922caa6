/*
 * Connects the Outlook host to services resolved from one static provider, which the static
 * constructor takes from Bootstrapper. Every service property below looks its object up again on
 * each access instead of holding it. When Outlook requests the ribbon, the WPF application,
 * synchronization context and theme resources are set up before the ribbon object is returned.
 * Init then attaches the filing task pane to the active explorer, hands the Outlook application to
 * the selection source, hooks up Outlook events and applies saved settings. The pane lives in one
 * explorer at a time, tracked in _activeExporer, and is moved by removing it and adding it again.
 * Settings flow between Settings.Default and the filing context in both directions, and shutdown
 * resets the bootstrapper and ends the WPF application.
 */
using System;
using System.Reflection;
using System.Threading;
using System.Windows;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.Logging;
using Microsoft.Office.Core;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Outlook;
using Microsoft.Win32;
using Microsoft.Win32.SafeHandles;
using braraVio.Logging.Shared.Extensions;
using braraVio.Outlook.Connector.Composition.DI;
using braraVio.Outlook.Connector.Properties;
using braraVio.Outlook.Synchronisation.API.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn.Automation;
using braraVio.Outlook.Synchronisation.API.Interfaces.Composition.DI;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.API.Structs;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Common;
using Application = Microsoft.Office.Interop.Outlook.Application;
using Exception = System.Exception;
using Task = System.Threading.Tasks.Task;

namespace braraVio.Outlook.Connector
{
    [System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
    [Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0)]
    public sealed partial class ThisAddIn : Microsoft.Office.Tools.Outlook.OutlookAddInBase, IThisAddIn
    {
        /// <summary>
        /// Each service property calls GetRequiredService on every access, so a missing
        /// registration throws at that access. Whether repeated accesses return the same instance
        /// depends on how the provider registers the service.
        /// </summary>
        private static IComApplication ComApplication => Provider.GetRequiredService<IComApplication>();

        private static Ribbon Ribbon => Provider.GetRequiredService<Ribbon>();

        private static IElementSelectionSource SelectionSource => Provider.GetRequiredService<IElementSelectionSource>();

        public static IFilingTaskPane ArchivingTaskPane => Provider.GetRequiredService<IFilingTaskPane>();

        /// <summary>
        /// The filing context carries the user options that LoadSettings and SaveSettings copy to
        /// and from Settings.Default, and it raises the ConnectionStateChanged event handled below.
        /// </summary>
        public static IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> FilingContext => Provider.GetRequiredService<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();

        /// <summary>
        /// Assigned once in the static constructor and read by every service property, so it has to
        /// be ready before any of them is used.
        /// </summary>
        private static readonly IServiceProvider Provider;

        private static readonly ILogger<IThisAddIn> _logger;
        public IDispatcherService DispatcherService => Provider.GetRequiredService<IDispatcherService>();

        

        /// <summary>
        /// Resolves the same service type as the private SelectionSource, exposed through the
        /// instance interface.
        /// </summary>
        public IElementSelectionSource OutlookMessageSelectionSource => Provider.GetRequiredService<IElementSelectionSource>();


        /// <summary>
        /// Runs before the first use of the type. If the logger cannot be resolved here, the type
        /// initializer fails and every later use of the class throws TypeInitializationException.
        /// </summary>
        static ThisAddIn()
        {
            // Hole den zentralen Provider
            Provider = Bootstrapper.Provider;
            _logger = Provider.GetRequiredService<ILogger<IThisAddIn>>();
        }

        /// <summary>
        /// FinishInitialization calls this right before OnStartup(), so both handlers are attached
        /// by the time Startup is raised.
        /// </summary>
        private void InternalStartup()
        {
            Startup += OnStartup;
            Shutdown += OnShutdown;
        }

        /// <summary>
        /// Copies four persisted options into the filing context. The pane width is not applied
        /// here but inside AddPaneToActiveExplorer.
        /// </summary>
        public void LoadSettings()
        {
            FilingContext.IsAutoPositionEnabled = Settings.Default.SelectFirstMatch;
            FilingContext.DeleteAfterArchiving = Settings.Default.DeleteAfterFiling;
            FilingContext.ShowHiddenRecords = Settings.Default.ShowHiddenRecords;
            FilingContext.StoreMessageAsDocument = Settings.Default.StoreMessageAsDocument;
        }

        /// <summary>
        /// Erstellt den Taskpane im aktiven Outlook-Explorer
        /// </summary>
        public void AddPaneToActiveExplorer()
        {
            // Uses whichever explorer is active at call time. The created CustomTaskPane is handed
            // to the pane service, and that explorer is recorded as the pane's current host.
            Explorer activeExplorer = Application.ActiveExplorer();

            // CustomTaskPanes.Add takes a WinForms UserControl, so the pane service has to be one;
            // any other type gives null here.
            System.Windows.Forms.UserControl userControl = ArchivingTaskPane as System.Windows.Forms.UserControl;

            ArchivingTaskPane.SetCostumTaskPane(CustomTaskPanes.Add(userControl, "Ablage in braraVio", activeExplorer));
            
            // This is the explorer that MovePaneToActiveExplorer and IsPaneInActiveExplorer
            // compare against.
            _activeExporer = activeExplorer;

            var paneWidth = Settings.Default.PaneWidth;
            // A stored width of 0 falls back to 510; a stored 420 stays 420.
            int width = paneWidth == 0 ? 510 : paneWidth;

            _logger.LogInfo("pane width: " + width);

            ArchivingTaskPane.PaneWidth = width;

        }

        public nint GetActiveExplorerHandle()
        {
            IntPtr outlookWindow = IntPtr.Zero;

            Explorer outlookExplorer = Application.ActiveExplorer();

            if (outlookExplorer != null)
            {
                // Looks the window up by the given class name string and the explorer's caption.
                // When no explorer is active, the result stays IntPtr.Zero.
                outlookWindow = FindWindow("rctrl_renwnd32\0", outlookExplorer.Caption);
            }

            return outlookWindow;
        }

        /// <summary>
        /// Verschiebt den TaskPane in den aktiven Outlook-Explorer (wird beim Wechsel von einem in einen anderen aufgerufen)
        /// </summary>
        public bool MovePaneToActiveExplorer()
        {
            // Returns false without any change when the pane already sits in the active explorer,
            // so repeated calls for the same explorer do nothing.
            Explorer outlookExplorer = Application.ActiveExplorer();
            if (ReferenceEquals(_activeExporer, outlookExplorer))
                return false;

            IFilingTaskPane pane = ArchivingTaskPane;
             
            // The width is captured before removal because AddPaneToActiveExplorer resets it from
            // the stored setting or 510. Restoring it afterwards keeps the current width; for
            // example, 600 stays 600 even if the setting holds 0.
            int lastWidth = pane.PaneWidth;
            var customTaskPane = pane.GetCustomTaskPane();
            // The hosted control is detached first, so removing the pane does not dispose it and it can be added again.
            customTaskPane.Control.Parent = null;
            CustomTaskPanes.Remove(customTaskPane);

            AddPaneToActiveExplorer();
            pane.PaneWidth = lastWidth;
            
            // True tells the caller that the pane was recreated in another explorer.
            return true;
        }

        /// <summary>
        /// Compares references with the explorer recorded by AddPaneToActiveExplorer. It is false
        /// while no pane has been added and an explorer is active.
        /// </summary>
        public bool IsPaneInActiveExplorer()
        {
            return ReferenceEquals(Application.ActiveExplorer(), _activeExporer);
        }

        #region Ribbon Extensibility

        /// <summary>
        /// The object returned here is what COM callers receive through this add-in's
        /// COMAddIn.Object.
        /// </summary>
        protected override object RequestComAddInAutomationService()
        {
            return ComApplication;
        }


        [STAThread]
        protected override IRibbonExtensibility CreateRibbonExtensibilityObject()
        {
            try
            {
                // The WPF environment is set up before the ribbon is resolved and returned, and
                // InitializeEnvironment must also precede InitializeCustomPane. Any failure is
                // shown in a message box and then rethrown.
                InitializeEnvironment();
                // Subscribed here; a change to the disconnected state clears the session
                // provider's active application.
                FilingContext.ConnectionStateChanged += OnConnectionStateChanged;

                return Ribbon;
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show(ex.ToString());
                throw;
            }
        }
        #endregion

        /// <summary>
        /// Init
        /// </summary>
        private void Init()
        {
            // The pane, the selection source and the event hookup come first. LoadSettings runs
            // last and pushes the saved options into the filing context.
            InitializeCustomPane();
            InitializeSelectionSource();
            HookUpOutlookEvents();

            LoadSettings();
        }

        private static void SaveSettings()
        {
            Settings.Default.SelectFirstMatch = FilingContext.IsAutoPositionEnabled;
            Settings.Default.DeleteAfterFiling = FilingContext.DeleteAfterArchiving;
            Settings.Default.ShowHiddenRecords = FilingContext.ShowHiddenRecords;
            Settings.Default.PaneWidth = ArchivingTaskPane.PaneWidth;
            // A null StoreMessageAsDocument is stored as false.
            Settings.Default.StoreMessageAsDocument = FilingContext.StoreMessageAsDocument.HasValue && FilingContext.StoreMessageAsDocument.Value;

            try
            {
                // A failing save is logged and swallowed, so the calling shutdown path continues
                // with the settings unsaved.
                Settings.Default.Save();
            }
            catch (Exception ex)
            {
                _logger.LogException(ex.Message, ex);
            }
        }

        /// <summary>
        /// Settings are saved before the WPF application is shut down. If either step throws, the
        /// exception is only logged.
        /// </summary>
        private static void OnOutlookQuit()
        {
            try
            {
                SaveSettings();
                System.Windows.Application.Current.Shutdown();
            }
            catch (Exception ex)
            {
                _logger.LogException(ex.Message, ex);
            }
        }

        /// <summary>
        /// Initialisiert die WPF-Umgebung (Application, Assembly, Resources)
        /// Muss vor InitializeCustomPane() aufgerufen werden
        /// </summary>
        private static void InitializeEnvironment()
        {
            // Stelle sicher, dass Application existiert
            if (System.Windows.Application.Current == null)
            {
                // Erstelle die Application EXPLIZIT mit unserem Namespace, nicht die generierte
                App app = Provider.GetRequiredService<App>();
                app.ShutdownMode = System.Windows.ShutdownMode.OnExplicitShutdown; // damit werden nicht alle fenster geschlossen, wenn mal eins geschlossen wird
            }

            // Setup SynchronizationContext für WPF
            System.Windows.Forms.WindowsFormsSynchronizationContext windowsFormsSyncContext = new();
            // Installs a WinForms synchronization context on the calling thread, replacing any
            // context set earlier. Work posted to this context therefore runs through the WinForms
            // message loop.
            SynchronizationContext.SetSynchronizationContext(windowsFormsSyncContext);

            // Setup Resource Assembly
            if (Assembly.GetEntryAssembly() == null)
            {
                // When hosted by Outlook there is no managed entry assembly, so WPF is told which
                // assembly supplies its application resources.
                System.Windows.Application.ResourceAssembly = typeof(App).Assembly;
            }

            // Lade WPF-Ressourcen
            ResourceDictionary resourceDictionary = (ResourceDictionary)System.Windows.Application.LoadComponent(new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Themes/ThemesDictionary.xaml", UriKind.Relative));
            // The null-conditional skips merging when no WPF application exists. Each call merges
            // one more instance of the dictionary.
            System.Windows.Application.Current?.Resources.MergedDictionaries.Add(resourceDictionary);
            
        }

        /// <summary>
        /// Only the disconnected case acts: if a session provider is registered, its active
        /// application is cleared with two nulls. Errors are logged rather than passed back to the
        /// code that raised the event.
        /// </summary>
        private static void OnConnectionStateChanged(object? sender, EventArgs e)
        {
            try
            {
                if (!FilingContext.IsConnected)
                {
                    ISessionProvider? sessionProvider = Provider.GetService<ISessionProvider>();
                    if (sessionProvider != null)
                        sessionProvider.SetActiveApplication(null, null);
                }
            }
            catch (Exception ex)
            {
                _logger.LogException(ex.Message, ex);
            }
        }

        /// <summary>
        /// A missing pane or pane collection throws, but the exception is caught below, so a
        /// failure only logs and shows a message box. On success the pane receives this add-in and
        /// is attached to the active explorer.
        /// </summary>
        private void InitializeCustomPane()
        {
            try
            {
                if (ArchivingTaskPane is null)
                    throw new ArgumentNullException(nameof(ArchivingTaskPane), "ArchivingTaskPane is null");

                if (CustomTaskPanes == null)
                    throw new ArgumentNullException(nameof(CustomTaskPanes), "CustomTaskPanes is null");

                Explorer currentExplorer = Application.ActiveExplorer();

                if (ArchivingTaskPane is not { } paneControl)
                    return;

                // The pane gets its reference to the add-in before AddPaneToActiveExplorer shows
                // it.
                paneControl.SetAddin(this);

                AddPaneToActiveExplorer();
            }
            catch (Exception ex)
            {
                _logger.LogException(ex.Message, ex);
                System.Windows.MessageBox.Show("could not create taskpane\n" + ex.Message);
            }
        }

        private void InitializeSelectionSource()
        {
            // Hands over the host Application that Initialize obtains, so this must run after
            // Initialize.
            SelectionSource.SetOutlookApplication(Application);
        }

        /// <summary>
        /// Resets the bootstrapper first, then shuts the WPF application down as OnOutlookQuit
        /// does, but without saving settings.
        /// </summary>
        private static void OnShutdown(object? sender, EventArgs e)
        {
            Bootstrapper.Reset();
            // Sicherstellen dass WPF-Application heruntergefahren wird
            System.Windows.Application.Current.Shutdown();
        }

        #region VSTO generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public ThisAddIn(Microsoft.Office.Tools.Outlook.Factory factory, IServiceProvider serviceProvider) : base(factory, serviceProvider, "AddIn", "ThisAddIn")
        {
            // Globals.Factory is set here because InitializeControls later creates the task pane
            // collection through it.
            this.missing = System.Type.Missing;
            Globals.Factory = factory;
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void Initialize()
        {
            base.Initialize();
            // The host Application and Globals.ThisAddIn are set before the caching, control and
            // data steps below, so those steps can rely on them.
            this.Application = this.GetHostItem<Microsoft.Office.Interop.Outlook.Application>(typeof(Microsoft.Office.Interop.Outlook.Application), "Application");
            Globals.ThisAddIn = this;

            System.Windows.Forms.Application.EnableVisualStyles();
            this.InitializeCachedData();
            this.InitializeControls();
            this.InitializeComponents();
            this.InitializeData();
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void FinishInitialization()
        {
            this.InternalStartup();
            this.OnStartup();
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void InitializeDataBindings()
        {
            // BeginInit and EndInit bracket data binding for the add-in and for its task pane
            // collection.
            this.BeginInitialization();
            this.BindToData();
            this.EndInitialization();
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeCachedData()
        {
            // Without a data host there is nothing to fill. With one, cached data is filled only
            // when its cache is already initialized.
            if (this.DataHost == null)
            {
                return;
            }
            if (this.DataHost.IsCacheInitialized)
            {
                this.DataHost.FillCachedData(this);
            }
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeData()
        {
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void BindToData()
        {
        }

        [System.Diagnostics.DebuggerNonUserCode, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        private void StartCaching(string MemberName)
        {
            this.DataHost.StartCaching(this, MemberName);
        }

        [System.Diagnostics.DebuggerNonUserCode, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        private void StopCaching(string MemberName)
        {
            this.DataHost.StopCaching(this, MemberName);
        }

        [System.Diagnostics.DebuggerNonUserCode, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        private bool IsCached(string MemberName)
        {
            return this.DataHost.IsCached(this, MemberName);
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void BeginInitialization()
        {
            this.BeginInit();
            this.CustomTaskPanes.BeginInit();
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void EndInitialization()
        {
            this.CustomTaskPanes.EndInit();
            this.EndInit();
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeControls()
        {
            // AddPaneToActiveExplorer and MovePaneToActiveExplorer add panes to this collection
            // and remove them from it.
            this.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(null, null, "CustomTaskPanes", "CustomTaskPanes", this);
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeComponents()
        {
        }

        [System.Diagnostics.DebuggerNonUserCode, System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        private bool NeedsFill(string MemberName)
        {
            return this.DataHost.NeedsFill(this, MemberName);
        }

        [System.Diagnostics.DebuggerNonUserCode, System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0"), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void OnShutdown()
        {
            // Task panes are disposed before the base shutdown runs.
            this.CustomTaskPanes.Dispose();
            base.OnShutdown();
        }

        #endregion
    }
}
