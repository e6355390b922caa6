using System;
using System.IO;
using braraVio.Interop.Data;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Installers;
using braraVio.Outlook.Synchronisation.DataAccess.Installers;
using braraVio.Outlook.Synchronisation.Gateways.Installers;
using braraVio.Outlook.Synchronisation.Managers.Installers;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using braraVio.Outlook.Synchronisation.Models.Installers;
using braraVio.Outlook.Synchronisation.Services.Installers;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Installers;
using braraVio.Tests.Shared;
using Microsoft.Extensions.DependencyInjection;
using Xunit;
using Ol = Microsoft.Office.Interop.Outlook;

namespace braraVio.Outlook.Synchronisation.Services.Tests
{
    /// <summary>
    /// The sync engine as the Outlook add-in (046) composes it: its container of the parts'
    /// installers, the CRM client registered with the session provider, Outlook's application handed
    /// to the repositories.
    /// </summary>
    internal sealed class Engine : IDisposable
    {
        public Engine(string databaseFile)
        {
            // No message loop runs in a test: continuations must not be posted to a WinForms
            // context that the tray icon's controls would install on the test's thread.
            System.Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = false;
            DatabaseFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".odb");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", databaseFile), DatabaseFile);

            // The installers in the order of 046's Composition/DI/Bootstrapper (its own BaseInstall aside).
            Provider = new ServiceCollection()
                .WatchesInstall().QueuesInstall().ExceptionsInstall().ResultsInstall().SettingsInstall()
                .BraraViosInstall().SessionProvidersInstall().ComparersInstall().OutlooksInstall().PoolsInstall()
                .TransformersInstall().ObservableCollectionsInstall().SynchronisationCommandsInstall().ViewModelsInstall()
                .FeaturesInstall().FoldersInstall().BraraVioRepositoriesInstall().OutlookRepositoriesInstall()
                .SelectionsUiInstall().GatewaysSelectionsInstall().ModulesInstall().FilingsSInstall().FilingsMInstall()
                .CapabilitiesInstall().UIsInstall().ViewsInstall().ControlsInstall().ContextsInstall().FilesInstall()
                .CommandsInstall().EnabledCallbacksInstall().SearchesCommandsInstall().FilingCommandsInstall()
                .DragDropsInstall().FactoriesInstall()
                .BuildServiceProvider();
            Factory = Provider.GetRequiredService<IInstanceFactory>();

            // The CRM client registers with the add-in (Automation.Application.Register).
            Client = new ApplicationClass();
            Client.OpenDatabase(DatabaseFile, "ADMIN", "secret");
            Sessions = Factory.Create<ISessionProvider>();
            Sessions.SetActiveApplication(Client);
            Factory.Create<IBraraVioBaseRepository>().Database = Sessions.BackgroundSession;

            // Outlook itself: the add-in's application object.
            Outlook = new Ol.Application();
            Factory.Create<IOutlookBaseRepository>().Application = Outlook;
        }

        public string DatabaseFile { get; }
        public ServiceProvider Provider { get; }
        public IInstanceFactory Factory { get; }
        public ApplicationClass Client { get; }
        public ISessionProvider Sessions { get; }
        public Ol.Application Outlook { get; }

        /// <summary>The table snapshot that the filing context takes when it is initialised.</summary>
        public void TakeSnapshot() => Factory.Create<IStructuredTableProvider<SearchConfiguration, ImportConfiguration>>().TakeSnapshot(null).Wait();

        /// <summary>
        /// The container lives as long as the add-in (its disposables reach back into it while it is
        /// disposed); the tray icon goes as the add-in's shutdown removes it (else its finalizer
        /// would reach for the X connection after WinForms has closed it), and the database copy.
        /// </summary>
        public void Dispose()
        {
            Factory.Create<INotifyIconPresenter>().Dispose();
            File.Delete(DatabaseFile);
        }
    }

    /// <summary>
    /// The engine's tray icon is a WinForms NotifyIcon, which needs an X display: one Xvfb for all
    /// the engine's tests (tests/Shared/Display.cs), which take turns, as one add-in would: Mono's
    /// WinForms keeps one balloon window for all tray icons, and its controls are not meant for
    /// several threads.
    /// </summary>
    [CollectionDefinition(nameof(Engine))]
    public sealed class EngineCollection : ICollectionFixture<Display>
    {
    }
}
