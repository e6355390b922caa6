/*
 * Registers the contact, appointment and task item gateways as transient, so each resolution
 * yields a separate object.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Contracts.Gateways.Selections;
    using Gateways.Selections;

    internal class SelectionsInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            container.Register(Component.For<IOlContactItem>().ImplementedBy<OlContactItem>().LifeStyle.Transient);
            container.Register(Component.For<IOlAppointmentItem>().ImplementedBy<OlAppointmentItem>().LifeStyle.Transient);
            container.Register(Component.For<IOlTaskItem>().ImplementedBy<OlTaskItem>().LifeStyle.Transient);    
        }
    }
}
