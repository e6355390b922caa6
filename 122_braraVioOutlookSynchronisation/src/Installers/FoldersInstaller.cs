/*
 * Registers the Outlook folder data model as transient, so every resolution builds a new instance.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using BusinessObjects.Models.Folders;
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Contracts.BusinessObjects.Models.Folders;

    internal class FoldersInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            container.Register(Component.For<IOlFolderData>().ImplementedBy<OlFolderData>().LifeStyle.Transient);
        }
    }
}
