/*
 * Registers the download, comparison and save modules as transient; only the interfaces closed
 * over ISyncable are registered, so callers must resolve exactly ISyncDataDownload<ISyncable> and
 * its two siblings.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Contracts.Gateways.Selections;
    using Contracts.Services.Modules;
    using Services.Modules;

    internal class ModulesInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            container.Register(Component.For<ISyncDataDownload<ISyncable>>().ImplementedBy<SyncDataDownload>().LifeStyle.Transient);
            container.Register(Component.For<ISyncDataComparison<ISyncable>>().ImplementedBy<SyncDataComparison>().LifeStyle.Transient);
            container.Register(Component.For<ISyncDataSave<ISyncable>>().ImplementedBy<SyncDataSave>().LifeStyle.Transient);
        }
    }
}
