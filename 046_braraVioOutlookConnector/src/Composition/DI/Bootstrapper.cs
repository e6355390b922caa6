/*
 * Lazily builds one process-wide dependency injection container and hands it out on demand.
 * GetProvider chains installer extension methods onto a fresh ServiceCollection and builds the
 * provider once, using a double-checked lock so concurrent first callers share one instance. Reset
 * disposes that instance and clears it, so the next GetProvider call builds a new container from
 * the same installers.
 */
using System;
using System.Diagnostics;
using System.Reflection;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Connector.Installers;
using braraVio.Outlook.Synchronisation.Common.Installers;
using braraVio.Outlook.Synchronisation.DataAccess.Installers;
using braraVio.Outlook.Synchronisation.Gateways.Installers;
using braraVio.Outlook.Synchronisation.Managers.Installers;
using braraVio.Outlook.Synchronisation.Models.Installers;
using braraVio.Outlook.Synchronisation.Services.Installers;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Installers;

namespace braraVio.Outlook.Connector.Composition.DI
{
    internal static class Bootstrapper
    {
        #region Instance

        /// <summary>
        /// Guards both building and resetting, so Reset cannot clear the field while another thread
        /// is assigning it.
        /// </summary>
        private static readonly object  Lock = new object();

        /// <summary>
        /// Stays null until the first GetProvider call and again after Reset.
        /// </summary>
        private static IServiceProvider _provider;

        internal static IServiceProvider Provider =>
            GetProvider();

        #endregion
        #region Methods

        internal static IServiceProvider GetProvider()
        {
            // Lock-free fast path once the provider exists.
            if (_provider != null) return _provider;

            lock (Lock)
            {
                // Checked again inside the lock because another thread may have built the provider
                // while this one waited; without it a second container would be built and the
                // first one lost.
                if (_provider != null) return _provider;

                var fileVersion = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).FileVersion;

                // Each installer returns the collection, so the calls chain; if two installers
                // register the same service type, resolving a single instance yields the later
                // registration, so reordering this chain can change which implementation is used.
                _provider =
                    new ServiceCollection()
                        .WatchesInstall()
                        .QueuesInstall()
                        .ExceptionsInstall()
                        .ResultsInstall()
                        .SettingsInstall()
                        .BraraViosInstall()
                        .SessionProvidersInstall()
                        .ComparersInstall()
                        .OutlooksInstall()
                        .PoolsInstall()
                        .TransformersInstall()
                        .ObservableCollectionsInstall()
                        .SynchronisationCommandsInstall()
                        .ViewModelsInstall()
                        .FeaturesInstall()
                        .FoldersInstall()
                        .BraraVioRepositoriesInstall()
                        .OutlookRepositoriesInstall()
                        .SelectionsUiInstall()
                        .GatewaysSelectionsInstall()
                        .ModulesInstall()
                        .FilingsSInstall()
                        .FilingsMInstall()
                        .CapabilitiesInstall()
                        .UIsInstall()
                        .ViewsInstall()
                        .ControlsInstall()
                        .ContextsInstall()
                        .FilesInstall()
                        .CommandsInstall()
                        .EnabledCallbacksInstall()
                        .SearchesCommandsInstall()
                        .FilingCommandsInstall()
                        .DragDropsInstall()
                        .FactoriesInstall()
                        .BaseInstall()
                        .BuildServiceProvider();
            }

            return _provider;
        }

        /// <summary>
        /// Callers that kept the old provider still hold a disposed instance after this runs.
        /// </summary>
        internal static void Reset()
        {
            lock (Lock)
            {
                // Disposing the provider also disposes the disposable services it created; a null
                // field fails the pattern match and is skipped.
                if (_provider is IDisposable d) d.Dispose();

                _provider = null;
            }
        }

        #endregion
    }
}
