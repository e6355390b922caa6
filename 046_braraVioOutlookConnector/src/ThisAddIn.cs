using Microsoft.Extensions.DependencyInjection;
using Microsoft.Office.Interop.Outlook;
using Microsoft.Office.Tools;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using braraVio.Outlook.Connector.Composition.DI;
using braraVio.Outlook.Connector.Properties;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn.Automation;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts;
using System;
using System.ComponentModel.Design;
using System.Reflection;
using System.Windows;
using System.Windows.Forms;
using UserControl = System.Windows.Forms.UserControl;
using Exception = System.Exception;

namespace braraVio.Outlook.Connector
{
    [StartupObject(0)]
    [System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
    public sealed partial class ThisAddIn : Microsoft.Office.Tools.Outlook.OutlookAddInBase, global::braraVio.Outlook.Synchronisation.API.Interfaces.AddIn.IThisAddIn
    {
        private static IComApplication ComApplication => Provider.GetRequiredService<IComApplication>();

        private static Ribbon Ribbon => Provider.GetRequiredService<Ribbon>();

        private static IElementSelectionSource SelectionSource => Provider.GetRequiredService<IElementSelectionSource>();

        public static IFilingTaskPane ArchivingTaskPane => Provider.GetRequiredService<IFilingTaskPane>();

        public static IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> FilingContext => Provider.GetRequiredService<IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs>>();

        public IDispatcherService DispatcherService => Provider.GetRequiredService<IDispatcherService>();

        public IElementSelectionSource OutlookMessageSelectionSource => Provider.GetRequiredService<IElementSelectionSource>();

        static ThisAddIn()
        {
            Provider = Bootstrapper.Provider;
        }

        public void LoadSettings()
        {
            var settings = Settings.Default;
            FilingContext.IsAutoPositionEnabled = settings.SelectFirstMatch;
            FilingContext.DeleteAfterArchiving = settings.DeleteAfterFiling;
            FilingContext.ShowHiddenRecords = settings.ShowHiddenRecords;
            FilingContext.StoreMessageAsDocument = settings.StoreMessageAsDocument;
        }

        public void AddPaneToActiveExplorer()
        {
            var activeExplorer = Application.ActiveExplorer();
            var userControl = ArchivingTaskPane as UserControl;
            var pane = CustomTaskPanes.Add(userControl, "Ablage in braraVio", activeExplorer);
            ArchivingTaskPane.SetCostumTaskPane(pane);
            _activeExporer = activeExplorer; // save this for later               
            var paneWidth = Settings.Default.PaneWidth;
            ArchivingTaskPane.PaneWidth = paneWidth == 0 ? 510 : paneWidth;
        }

        public IntPtr GetActiveExplorerHandle()
        {
            var explorerHwnd = IntPtr.Zero;
            var activeExplorer = Application.ActiveExplorer();
            if (activeExplorer != null)
            {
                explorerHwnd = FindWindow("rctrl_renwnd32\0", activeExplorer.Caption);
            }
            return explorerHwnd;
        }

        public bool MovePaneToActiveExplorer()
        {
            var activeExplorer = Application.ActiveExplorer();
            if (_activeExporer == activeExplorer) return false;

            /* The active explorer is different, so re-add task pane to it */
            var archivingTaskPane = ArchivingTaskPane;
            var width = archivingTaskPane.PaneWidth;
            var customTaskPane = archivingTaskPane.GetCustomTaskPane();
            // The hosted control is detached first, so removing the pane does not dispose it and it can be added again.
            customTaskPane.Control.Parent = null;
            CustomTaskPanes.Remove(customTaskPane);

            AddPaneToActiveExplorer();
            archivingTaskPane.PaneWidth = width;
            return true;
        }

        public bool IsPaneInActiveExplorer()
        {
            return Application.ActiveExplorer() == _activeExporer;
        }

        protected override object RequestComAddInAutomationService()
        {
            return ComApplication; // implements IComApplication ->  containing methods that can be called from macros

        }

        [STAThread]
        protected override Microsoft.Office.Core.IRibbonExtensibility CreateRibbonExtensibilityObject()
        {

            try
            {
                InitializeEnvironment();
                FilingContext.ConnectionStateChanged += OnConnectionStateChanged;
                return Ribbon;
            }
            catch (Exception e)
            {
                System.Windows.MessageBox.Show(e.ToString());
                throw;
            }
        }

        private void Init()
        {            

            InitializeCustomPane();
            InitializeSelectionSource();
            HookUpOutlookEvents();
            LoadSettings();
        }

        private static void SaveSettings()
        {
            var settings = Settings.Default;
            settings.SelectFirstMatch = FilingContext.IsAutoPositionEnabled;
            settings.DeleteAfterFiling = FilingContext.DeleteAfterArchiving;
            settings.ShowHiddenRecords = FilingContext.ShowHiddenRecords;
            settings.PaneWidth = ArchivingTaskPane.PaneWidth;
            settings.StoreMessageAsDocument = FilingContext.StoreMessageAsDocument.HasValue && FilingContext.StoreMessageAsDocument.Value;

            try
            {
                settings.Save();
            }
            catch (Exception )
            {
            }
        }

        private static void OnOutlookQuit()
        {
            try
            {
                SaveSettings();
                System.Windows.Application.Current.Shutdown();
            }
            catch (Exception )
            {
            }
        }

        private static void InitializeEnvironment()
        {
            if (System.Windows.Application.Current == null)
            {
                Provider.GetRequiredService<App>().ShutdownMode = ShutdownMode.OnExplicitShutdown;
            }
            System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
            if (Assembly.GetEntryAssembly() == null)
            {
                System.Windows.Application.ResourceAssembly = typeof(App).Assembly;
            }
            System.Windows.ResourceDictionary dictionary = (System.Windows.ResourceDictionary)System.Windows.Application.LoadComponent(new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Themes/ThemesDictionary.xaml", UriKind.Relative));
            System.Windows.Application.Current?.Resources.MergedDictionaries.Add(dictionary);
        }

        private static void OnConnectionStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (FilingContext.IsConnected) return;
                var provider = Provider.GetService<ISessionProvider>();
                if (provider == null) return;
                provider.SetActiveApplication(null, null);
            }
            catch (Exception )
            {
            }
        }

        private void InitializeCustomPane()
        {
            try
            {
                var archivingTaskPane = ArchivingTaskPane;
                if (archivingTaskPane == null) throw new ArgumentNullException(nameof(ArchivingTaskPane), "ArchivingTaskPane is null");
                if (CustomTaskPanes == null) throw new ArgumentNullException(nameof(CustomTaskPanes), "CustomTaskPanes is null");
                Application.ActiveExplorer();
                if (archivingTaskPane == null) return;
                archivingTaskPane.SetAddin(this);
                AddPaneToActiveExplorer();
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show("could not create taskpane\n" + ex.Message);
            }
        }

        private void InitializeSelectionSource()
        {
            SelectionSource.SetOutlookApplication(Application);
        }

        private static void OnShutdown(object sender, EventArgs e)
        {
            Bootstrapper.Reset();
            System.Windows.Application.Current.Shutdown();
        }

        private void InternalStartup()
        {
            this.Startup += new System.EventHandler(OnStartup);
            this.Shutdown += new System.EventHandler(ThisAddIn.OnShutdown);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        public ThisAddIn(Microsoft.Office.Tools.Outlook.Factory factory, System.IServiceProvider serviceProvider) : base(factory, serviceProvider, "AddIn", "ThisAddIn")
        {
            missing = System.Type.Missing;
            Globals.Factory = factory;
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void Initialize()
        {
            base.Initialize();
            Application = base.GetHostItem<Microsoft.Office.Interop.Outlook.Application>(typeof(Microsoft.Office.Interop.Outlook.Application), "Application");
            Globals.ThisAddIn = this;
            System.Windows.Forms.Application.EnableVisualStyles();
            InitializeCachedData();
            InitializeControls();
            InitializeComponents();
            InitializeData();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void FinishInitialization()
        {
            InternalStartup();
            OnStartup();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void InitializeDataBindings()
        {
            BeginInitialization();
            BindToData();
            EndInitialization();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeCachedData()
        {
            if (base.DataHost == null) return;
            if (base.DataHost.IsCacheInitialized)
            {
                base.DataHost.FillCachedData(this);
            }
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeData()
        {
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void BindToData()
        {
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        private void StartCaching(string MemberName)
        {
            base.DataHost.StartCaching(this, MemberName);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        private void StopCaching(string MemberName)
        {
            base.DataHost.StopCaching(this, MemberName);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        private bool IsCached(string MemberName)
        {
            return base.DataHost.IsCached(this, MemberName);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void BeginInitialization()
        {
            this.BeginInit();
            CustomTaskPanes.BeginInit();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void EndInitialization()
        {
            CustomTaskPanes.EndInit();
            this.EndInit();
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeControls()
        {
            CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(null, null, "CustomTaskPanes", "CustomTaskPanes", this);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        private void InitializeComponents()
        {
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        private bool NeedsFill(string MemberName)
        {
            return base.DataHost.NeedsFill(this, MemberName);
        }

        [System.Diagnostics.DebuggerNonUserCode]
        [System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "18.0.0.0")]
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        protected override void OnShutdown()
        {
            CustomTaskPanes.Dispose();
            base.OnShutdown();
        }

    }

    [System.Diagnostics.DebuggerNonUserCode]
    internal sealed class ThisFormRegionCollection : Microsoft.Office.Tools.Outlook.FormRegionCollectionBase
    {


        public ThisFormRegionCollection(System.Collections.Generic.IList<Microsoft.Office.Tools.Outlook.IFormRegion> list) : base(list)
        {

        }

        internal WindowFormRegionCollection this[Microsoft.Office.Interop.Outlook.Explorer explorer]
        {
            get
            {
                return (WindowFormRegionCollection)Globals.ThisAddIn.GetFormRegions(explorer, typeof(WindowFormRegionCollection));
            }
        }

        internal WindowFormRegionCollection this[Microsoft.Office.Interop.Outlook.Inspector inspector]
        {
            get
            {
                return (WindowFormRegionCollection)Globals.ThisAddIn.GetFormRegions(inspector, typeof(WindowFormRegionCollection));
            }
        }
    }

    [System.Diagnostics.DebuggerNonUserCode]
    internal sealed class WindowFormRegionCollection : Microsoft.Office.Tools.Outlook.FormRegionCollectionBase
    {


        public WindowFormRegionCollection(System.Collections.Generic.IList<Microsoft.Office.Tools.Outlook.IFormRegion> list) : base(list)
        {

        }
    }
}
