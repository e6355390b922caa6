/*
 * Registers the two read models as transient, so each resolution, including each injection into
 * another component, gets its own new instance.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using BusinessObjects.Models.Cruds;
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Contracts.BusinessObjects.Models.Cruds;

    internal class CrudsInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            container.Register(Component.For<IOrgRead>().ImplementedBy<OrgRead>().LifeStyle.Transient);
            container.Register(Component.For<IOlRead>().ImplementedBy<OlRead>().LifeStyle.Transient);
        }
    }
}
