/*
 * Registers the Outlook contact, appointment and general repositories as singletons, so every
 * component resolved from one container shares one instance of each until the container is reset.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Contracts.DataAccess.Repositories.Outlook;
    using DataAccess.Repositories.Outlook;

    internal class OutlookRepositoriesInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            container.Register(Component.For<IOlContactItemRepository>().ImplementedBy<OlContactItemRepository>().LifeStyle.Singleton);
            container.Register(Component.For<IOlAppointmentItemRepository>().ImplementedBy<OlAppointmentItemRepository>().LifeStyle.Singleton);
            container.Register(Component.For<IOutlookRepository>().ImplementedBy<OutlookRepository>().LifeStyle.Singleton);
        }
    } 
}
