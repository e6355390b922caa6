/*
 * Runs the Outlook add-in's start-up, archiving task-pane placement and settings persistence,
 * resolving every service from the MEF container in the static Composer. Office calls
 * CreateRibbonExtensibilityObject before Startup; it prepares WPF and composes the container
 * before the ribbon is resolved. Init then places the pane, wires the selection source and loads
 * settings. _activeExporer records the explorer that hosts the pane for the move and check
 * methods, and SaveSettings, called from OnOutlookQuit, writes the settings back.
 */
using System;
using Castle.Windsor;
using Microsoft.Office.Tools;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Threading;
using System.Windows;
using log4net;
using Microsoft.Office.Core;
using Microsoft.Office.Tools.Outlook;
using Microsoft.VisualStudio.Tools.Applications.Runtime;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn;
using braraVio.Outlook.Synchronisation.API.Interfaces.AddIn.Automation;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.UI;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Controls;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Results;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Connector.Composition;
using braraVio.Interop.Data;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.Config.Settings;

namespace braraVio.Outlook.Connector
{
	[StartupObject(0)]
	[PermissionSet(SecurityAction.Demand, Name = "FullTrust")]
	public sealed partial class ThisAddIn : OutlookAddInBase, IThisAddIn
	{
		#region Properties

		/// <summary>
		/// Each property read asks Composer.Container again. GetExportedValue throws when no
		/// export, or more than one, matches the contract.
		/// </summary>
		private static IComApplication ComApplication => Composer.Container.GetExportedValue<IComApplication>();

		private static Ribbon Ribbon => Composer.Container.GetExportedValue<Ribbon>();
		public static IFilingTaskPane ArchivingTaskPane => Composer.Container.GetExportedValue<IFilingTaskPane>();

		public static IFilingContext<SearchCategory, SearchConfiguration, ImportConfiguration, GroupInfo, ItemCollectionChangedEventArgs> FilingContext => Composer.Container.GetExportedValue<IFilingContext<SearchCategory,SearchConfiguration,ImportConfiguration,GroupInfo,ItemCollectionChangedEventArgs>>();
		public IDispatcherService DispatcherService => Composer.Container.GetExportedValue<IDispatcherService>();

		private static IElementSelectionSource SelectionSource => Composer.Container.GetExportedValue<IElementSelectionSource>();

		public IElementSelectionSource OutlookMessageSelectionSource => Composer.Container.GetExportedValue<IElementSelectionSource>();

		public IContainerProvider ContainerProvider => Composer.Container.GetExportedValue<IContainerProvider>();

		#endregion

		#region Methods
		
		/// <summary>
		/// Copies four persisted user settings into the filing context; AddPaneToActiveExplorer
		/// applies the pane width setting separately.
		/// </summary>
		public void LoadSettings()
		{
			FilingContext.IsAutoPositionEnabled = Properties.Settings.Default.SelectFirstMatch;
			FilingContext.DeleteAfterArchiving = Properties.Settings.Default.DeleteAfterFiling;
			FilingContext.ShowHiddenRecords = Properties.Settings.Default.ShowHiddenRecords;
			FilingContext.StoreMessageAsDocument = Properties.Settings.Default.StoreMessageAsDocument;
		}

		/// <summary>
		/// Each call creates a new pane in the active explorer and records that explorer in
		/// _activeExporer.
		/// </summary>
		public void AddPaneToActiveExplorer()
		{
			var explorer = Application.ActiveExplorer();

			var window = ArchivingTaskPane as System.Windows.Forms.UserControl;
			ArchivingTaskPane.SetCostumTaskPane(CustomTaskPanes.Add(window, "Ablage in braraVio", explorer));
			_activeExporer = explorer;

			var paneWith = Properties.Settings.Default.PaneWidth;
			// A stored width of 0 means no width was saved, so 510 is used; a stored 620 is used
			// as it is.
			var width = paneWith == 0 ? 510 : paneWith;
			Log.Info("pane width: " + width);
			ArchivingTaskPane.PaneWidth = width;
		}
        
		/// <summary>
		/// Returns IntPtr.Zero when no explorer is active or when no window has the RENWND32 class
		/// and the explorer's caption.
		/// </summary>
		public nint GetActiveExplorerHandle()
		{
			var hWnd = IntPtr.Zero;
			var currentExplorer = Application.ActiveExplorer();
			if (currentExplorer != null)
				hWnd = FindWindow(RENWND32, currentExplorer.Caption);
			return hWnd;
		}

		public bool MovePaneToActiveExplorer()
		{
			var currentExplorer = Application.ActiveExplorer();

			// Returns false and moves nothing when the pane is already in the active explorer.
			if (_activeExporer == currentExplorer)
				return false;

			var archivingTaskPane = ArchivingTaskPane;
			// The live width is read before removal because AddPaneToActiveExplorer resets it to
			// the saved setting. With 510 saved and the pane dragged to 700, the pane ends at 700.
			var width = archivingTaskPane.PaneWidth;
			var customTaskPane = archivingTaskPane.GetCustomTaskPane();
			// The hosted control is detached first, so removing the pane does not dispose it and it can be added again.
			customTaskPane.Control.Parent = null;
			CustomTaskPanes.Remove(customTaskPane);
			AddPaneToActiveExplorer();
			archivingTaskPane.PaneWidth = width;
			return true;
		}

		public bool IsPaneInActiveExplorer() => Application.ActiveExplorer() == _activeExporer;

		#endregion

		#region Legacy
        [DllImport("USER32.DLL")]
		private static extern IntPtr FindWindow(string lpClassName, string lpWindowName);
	    private const string RENWND32 = "rctrl_renwnd32\0";

		/// <summary>
		/// Office asks for this object to expose as the add-in's COM automation object.
		/// </summary>
		protected override object RequestComAddInAutomationService()
		{
			
			return ComApplication;
		}

		/// <summary>
		/// This runs before Startup, so WPF and MEF composition are set up here for the Ribbon
		/// export to resolve. Failures are shown in full and then rethrown.
		/// </summary>
		[STAThread]
		protected override IRibbonExtensibility CreateRibbonExtensibilityObject() {
			try {
               
				InitializeEnvironment();
				InitializeComposition();
				return Ribbon;
			}
			catch (Exception e) {
				MessageBox.Show(e.ToString());
				throw e;
			}
            
		}

		#endregion

		#region Methods
		
		private void Init()
		{
			InitializeCustomPane();
			InitializeSelectionSource();
			HookUpOutlookEvents();
			LoadSettings();
		}

		private static void SaveSettings()
		{

			Properties.Settings.Default.SelectFirstMatch = FilingContext.IsAutoPositionEnabled;
			Properties.Settings.Default.DeleteAfterFiling = FilingContext.DeleteAfterArchiving;
			Properties.Settings.Default.ShowHiddenRecords = FilingContext.ShowHiddenRecords;
			Properties.Settings.Default.PaneWidth = ArchivingTaskPane.PaneWidth;
			// Comparing with true stores anything but true as false; a failed save below is only
			// logged.
			Properties.Settings.Default.StoreMessageAsDocument = FilingContext.StoreMessageAsDocument == true;
			try
			{
				Properties.Settings.Default.Save();
			}
			catch (Exception ex)
			{
				Log.Error(ex.Message, ex);
			}
		}

		/// <summary>
		/// If SaveSettings throws outside its own try, the error is logged and the WPF application
		/// is not shut down.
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
				Log.Error(ex.Message, ex);
			}
		}
		private static void InitializeEnvironment() {
			// Creating App sets Application.Current, and OnExplicitShutdown keeps it alive after
			// its windows close until Shutdown is called.
			if (System.Windows.Application.Current == null)
				new App().ShutdownMode = ShutdownMode.OnExplicitShutdown;

			SynchronizationContext.SetSynchronizationContext(new System.Windows.Forms.WindowsFormsSynchronizationContext());
			// Inside the Office host there may be no managed entry assembly, so the resource
			// assembly is set explicitly for the relative pack URI below to resolve.
			if (Assembly.GetEntryAssembly() == null)
				System.Windows.Application.ResourceAssembly = typeof(App).Assembly;
			var themeResources = (ResourceDictionary)System.Windows.Application.LoadComponent(new Uri("/braraVio.Outlook.Synchronisation.UIInfrastructure;component/Resources/Themes/ThemesDictionary.xaml", UriKind.Relative));
			System.Windows.Application.Current?.Resources.MergedDictionaries.Add(themeResources);
		}

		private static void InitializeComposition()
		{
			Composer.Compose();


			FilingContext.ConnectionStateChanged += OnConnectionStateChanged;
		}

		/// <summary>
		/// Only a disconnect acts, by clearing the session provider's active application; any
		/// exception is logged rather than raised to the event source.
		/// </summary>
		private static void OnConnectionStateChanged(object sender, EventArgs e)
		{
			try
			{
				if (FilingContext.IsConnected)
					return;

				var sessionProvider = Composer.Container.GetExport<ISessionProvider>();

				if (sessionProvider == null)
					return;
				sessionProvider.Value.SetActiveApplication(null);
			}
			catch (Exception e2) {
				Log.Error(e2.Message, e2);
			}
		}
		/// <summary>
		/// A null pane or pane collection is logged as fatal, but start-up does not stop. An
		/// exception while placing the pane is logged and shown, and start-up continues without the
		/// pane.
		/// </summary>
		private void InitializeCustomPane()
		{
			var fTaskPane = ArchivingTaskPane;
			if (fTaskPane == null)
				Log.Fatal("ArchivingTaskPane is null");

			if (CustomTaskPanes == null)
				Log.Fatal("CustomTaskPanes is null");

			try {
				var activeExplorer = Application.ActiveExplorer();
				fTaskPane.SetAddin(this);
				AddPaneToActiveExplorer();
			}
			catch (Exception ex)
			{
				Log.Error(ex);
				MessageBox.Show("could not create taskpane\n" + ex.Message);
				return;
			}
		}
		
		private void InitializeSelectionSource()
		{
			SelectionSource.SetOutlookApplication(Application);
		}

		private static void OnShutdown(object sender, EventArgs e)
		{
			_container.Dispose();
			System.Windows.Application.Current.Shutdown();
		}

		/// <summary>
		/// Called from FinishInitialization before OnStartup, so both handlers are attached first.
		/// </summary>
		private void InternalStartup()
		{
			Startup += OnStartup;
			Shutdown += OnShutdown;
		}
		#endregion
	}
}
