/*
 * Provides a COM-creatable server that a host application fills with its database and application
 * objects and then asks to open the attribute filter wizard window. The constructor sets the
 * thread's UI culture and the WPF default language, then logs the assembly version. Any error
 * there is shown in a message box instead of being thrown. Database and OrgData are kept in static
 * fields, so all instances share them, and both must be set before OpenFilterSetWizard, which
 * copies them into DbServer.Server.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Markup;
using braraVio.CRM.AttributeFilterWizard.DbServer;
using braraVio.CRM.AttributeFilterWizard.UI.Windows;
using braraVio.Interop.DbServer;
using braraVio.Interop.Data;
using System.Globalization;
using System.Threading;
using log4net;
using Application = braraVio.Interop.Data.Application;


namespace braraVio.CRM.AttributeFilterWizard
{
	#region interface IServer

	public interface IServer
	{
		void Initialize(Application orgData);
		Database Database { get; set; }
		Application OrgData { get; set; }

		void OpenFilterSetWizard();
	}

	#endregion

	[Guid("B5745596-258D-463B-816B-0785C4BFE404"), ClassInterface(ClassInterfaceType.None), ProgId("braraVio.CRM.AttributeFilterWizard.Server")]
	public partial class Server : IServer
	{
		#region private

		/// <summary>
		/// Static, so a value set through one instance is seen by every other instance.
		/// </summary>
		private static Database _database;
		private static Application _orgData;
		/// <summary>
		/// Guards the metadata override, which WPF accepts only once per type in a process.
		/// </summary>
		private static bool _languageInitialized;
		/// <summary>
		/// Per instance; null whenever no window is open.
		/// </summary>
		private TreeViewFilterWindow _uiWindow;
		private readonly ILog _log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod()?.DeclaringType);
		#endregion

		#region constructor, destructor

		public Server()
		{
			try
			{
				InitializeLocalization();
				_log.Debug("logging configured");
				LogVersions();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Merkmal-Filterassistent", MessageBoxButton.OK, MessageBoxImage.Error);
			}
		}
		#endregion

		public Database Database { get => _database; set => _database = value; }
		public Application OrgData { get => _orgData; set => _orgData = value; }


		public void OpenFilterSetWizard()
		{
			InitializeDbServer();

			if (_uiWindow == null)
			{
				_uiWindow = new TreeViewFilterWindow();
				// Clearing the field on close makes the next call build a new window instead of
				// activating a closed one.
				_uiWindow.Closed += (sender, args) => _uiWindow = null;
				_uiWindow.Show();
			}
			_uiWindow.Activate();
		}

		private void InitializeDbServer()
		{
			DbServer.Server.OrgApplication = OrgData;
			DbServer.Server.OrgDB = Database;
			// The tenant becomes a single bit flag: a SqlCookie of 3 gives 2^3 = 8.
			DbServer.Server.TenantNumber = (int)Math.Pow(2, Database.Tables.get_ActiveTenant().SqlCookie);
			DbServer.Server.HasLicense = Database.get_LicenseHasFeature("OSAFW") || Database.LicenseType == OrgDbLicenseEnum.orgDbLicenseDemo;
			DbServer.Server.IsSqlDb = Database.TableType.HasFlag(OrgDbTableTypesEnum.orgDbTableTypesSqlServer);
		}

		private void InitializeLocalization()
		{
			// Because language stays null, CurrentCulture is left unchanged and the UI culture is
			// set to match it.
			CultureInfo language = null;

			if (language != null)
			{
				Thread.CurrentThread.CurrentCulture = language;
			}

			Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture;

			if (!_languageInitialized)
			{
				// Without this override, WPF elements format bound values as en-US regardless of
				// the thread culture.
				FrameworkElement.LanguageProperty.OverrideMetadata(typeof(FrameworkElement),
					new FrameworkPropertyMetadata(XmlLanguage.GetLanguage(CultureInfo.CurrentCulture.IetfLanguageTag)));
				_languageInitialized = true;
			}
		}

		private void LogVersions()
		{
			var executingAssembly = Assembly.GetExecutingAssembly();
			// ProductVersion is read from the file's version resource, so it can differ from the
			// assembly version in FullName.
			var braraVio = FileVersionInfo
				.GetVersionInfo(executingAssembly.Location).ProductVersion;
			_log.DebugFormat("Starting {0} Version: {1}", executingAssembly.FullName, braraVio);
		}
	}
}
