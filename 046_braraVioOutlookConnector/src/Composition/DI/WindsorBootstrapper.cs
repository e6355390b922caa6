/*
 * Builds the Castle Windsor container lazily, once per process, and hands the same instance to
 * every caller. GetContainer, reached directly or through the Container property, creates a
 * WindsorContainer and runs each installer in the listed order by chaining the Install calls. The
 * finished container is kept in the static _container field, and the Lock object guards its first
 * build.
 */
using Castle.Windsor;
using braraVio.Outlook.Synchronisation.Common.Installers;
using braraVio.Outlook.Synchronisation.Managers.Installers;
using braraVio.Outlook.Synchronisation.Models.Installers;
using braraVio.Outlook.Synchronisation.Services.Installers;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Installers;
using DataAccessInstallers = braraVio.Outlook.Synchronisation.DataAccess.Installers;

namespace braraVio.Outlook.Connector.Composition.DI
{
    internal static class WindsorBootstrapper
    {
        #region Fields

        /// <summary>
        /// Serialises the first build so that concurrent callers cannot each construct a container.
        /// </summary>
        private static readonly object Lock = new object();
        private static IWindsorContainer _container;

        #endregion

        #region Properties

        internal static IWindsorContainer Container => GetContainer();

        #endregion

        #region Methods

        internal static IWindsorContainer GetContainer()
        {
            // The unlocked check lets every call after the first skip the lock. The second check
            // inside the lock stops a thread that waited on it from building another container
            // after the first thread has finished.
            if (_container == null)
            {
                lock (Lock)
                {
                    if (_container == null)
                        _container = new WindsorContainer()
                            .Install(new ComparersInstaller())
                            .Install(new OutlooksInstaller())
                            .Install(new PoolsInstaller())
                            .Install(new TransformersInstaller())
                            .Install(new ObservableCollectionsInstaller())
                            .Install(new SynchronisationCommandsInstaller())
                            .Install(new ViewModelsInstaller())
                            .Install(new FeaturesInstaller())
                            .Install(new BraraViosInstaller())
                            .Install(new FoldersInstaller())
                            .Install(new DataAccessInstallers.BraraVioRepositoriesInstaller())
                            .Install(new DataAccessInstallers.OutlookRepositoriesInstaller())
                            .Install(new Synchronisation.Gateways.Installers.GatewaysSelectionsInstaller())
                            .Install(new ModulesInstaller())
                            .Install(new Connector.Installers.BaseInstaller());
                }
            }

            return _container;
        }

        #endregion
    }
}
