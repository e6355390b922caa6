/*
 * Registers the container itself as the default IWindsorContainer, so resolved components can take
 * the container as a dependency.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;

    internal class BaseInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
           container.Register(Component.For<IWindsorContainer>().Instance(container).IsDefault());
        }
    } 
}
