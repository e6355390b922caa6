/*
 * Sets up MEF composition over a fixed set of assemblies and exposes it through the Common Service
 * Locator. The constructor builds a CompositionContainer from an aggregate of assembly catalogs,
 * and Compose must then be called to compose it and register it as the locator provider.
 */
using System.Collections.Generic;
using System.ComponentModel.Composition.Hosting;
using Microsoft.Practices.ServiceLocation;
using Prism.Mef;
using braraVio.Outlook.Synchronisation.DataAccess.Installers;

 

namespace braraVio.Outlook.Connector.Composition
{
    public sealed class ServiceComposer
    {
        #region Properties

        /// <summary>
        /// This is an iterator, so each enumeration creates new catalogs; the constructor
        /// enumerates it once. The named types only pick out their assemblies.
        /// </summary>
        private IEnumerable<AssemblyCatalog> BaseCatalogs
        {
            get
            {
                yield return new AssemblyCatalog(typeof (ServiceComposer).Assembly);
                yield return new AssemblyCatalog(typeof(ProvidersInstaller).Assembly);
                yield return new AssemblyCatalog(typeof(Synchronisation.Services.Installers.FilingsSInstaller).Assembly);
                yield return new AssemblyCatalog(typeof(Synchronisation.Managers.Installers.FilingsMInstaller).Assembly);
                yield return new AssemblyCatalog(typeof(Synchronisation.Gateways.Installers.CapabilitiesInstaller).Assembly);
                yield return new AssemblyCatalog(typeof(Synchronisation.UIInfrastructure.Installers.FilingCommandsInstaller).Assembly);
            }
        }

        public CompositionContainer Container { get; set; }

        #endregion

        #region ctor

        public ServiceComposer()
        {
            Container = new CompositionContainer(new AggregateCatalog(BaseCatalogs));
        }

        #endregion

        #region Methods

        public void Compose()
        {
            Container.Compose(new CompositionBatch());
            // The lambda reads Container when it is invoked, so the locator sees any later
            // replacement of the property.
            ServiceLocator.SetLocatorProvider(() => new MefServiceLocatorAdapter(Container));
        }

        #endregion
    }
}
