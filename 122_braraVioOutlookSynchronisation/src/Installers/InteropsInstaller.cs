/*
 * Registers ComObjectManager as transient, so each resolver gets its own release stack, while the
 * protected set stays shared because it is static.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Contracts.Managers.Interops;
    using Managers.Interops;

    internal class InteropsInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            container.Register(Component.For<IComObjectManager>().ImplementedBy<ComObjectManager>().LifeStyle.Transient);
        }
    }
}
