using System.Collections.Generic;
using System.ComponentModel.Composition.Hosting;
using System.ComponentModel.Composition.Primitives;
using braraVio.ePost.Filing;
using Prism.Mef;

namespace braraVio.Outlook.Connector
{
    /// <summary>
    /// Builds the MEF container from the filing component's assembly and this add-in's assembly,
    /// and makes it the global service locator.
    /// </summary>
    public sealed class ServiceComposer
    {
        public ServiceComposer()
        {
            var catalog = new AggregateCatalog(BaseCatalogs);
            Container = new CompositionContainer(catalog);
        }

        public CompositionContainer Container { get; set; }

        private IEnumerable<AssemblyCatalog> BaseCatalogs
        {
            get
            {
                // needed for export of window wrapper (ArchivingWindow)
                yield return new AssemblyCatalog(typeof(ArchivingControl).Assembly);

                yield return new AssemblyCatalog(typeof(ServiceComposer).Assembly);
            }
        }

        public void Compose()
        {
            // The batch is empty; the call only runs composition of the container before the
            // locator is set.
            Container.Compose(new CompositionBatch());
            Microsoft.Practices.ServiceLocation.ServiceLocator.SetLocatorProvider(() =>
                new MefServiceLocatorAdapter(Container));
        }
    }
}
