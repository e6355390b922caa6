/*
 * Registers the Outlook-backed selection source with a Castle Windsor container, so anything that
 * resolves IElementSelectionSource gets an OutlookSelectionSource.
 */
namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Selections;
    using braraVio.Outlook.Synchronisation.UIInfrastructure.Selections;

    public class SelectionsUIInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            // The transient lifestyle makes every resolve build a new OutlookSelectionSource
            // rather than sharing one instance.
            container.Register(Component.For<IElementSelectionSource>().ImplementedBy<OutlookSelectionSource>().LifeStyle.Transient);
        }
    }
}
