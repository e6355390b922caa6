/*
 * Registers the braraVio repositories as singletons, so every resolution from one container
 * returns the same instance of each; after ResetContainer a new container creates new instances.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Contracts.DataAccess.Repositories.BraraVio;
    using DataAccess.Repositories.BraraVio;

    internal class BraraVioRepositoriesInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            container.Register(Component.For<IOrgFeatureRepository>().ImplementedBy<OrgFeatureRepository>().LifeStyle.Singleton);
            container.Register(Component.For<IOrgActivityRepository>().ImplementedBy<OrgActivityRepository>().LifeStyle.Singleton);
            container.Register(Component.For<IBraraVioRepository>().ImplementedBy<BraraVioRepository>().LifeStyle.Singleton);
        }
    } 
}
