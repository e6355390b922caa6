/*
 * Registers the array transformers as transient, keyed by their closed generic interface: each of
 * the three IOrgTransformArray result types maps to one class, and IOlTransformArray is registered
 * only in its object-array form.
 */
namespace braraVio.Outlook.Synchronisation.Installers
{
    using Contracts.Managers.Transformers.Arrays;
    using Castle.MicroKernel.Registration;
    using Castle.MicroKernel.SubSystems.Configuration;
    using Castle.Windsor;
    using Managers.Transformers.BraraVio;
    using Managers.Transformers.Outlook;
    using System.Collections.Generic;

    internal class TransformersInstaller : IWindsorInstaller
    {
        public void Install(IWindsorContainer container, IConfigurationStore store)
        {
            // Resolution needs the exact closed type; for example,
            // IOrgTransformArray<IEnumerable<string>> yields OrgTransformToStrings.
            container.Register(Component.For<IOrgTransformArray<IEnumerable<object[]>>>().ImplementedBy<OrgTransformToObjects>().LifeStyle.Transient);
            container.Register(Component.For<IOrgTransformArray<IEnumerable<string>>>().ImplementedBy<OrgTransformToStrings>().LifeStyle.Transient);
            container.Register(Component.For<IOrgTransformArray<KeyValuePair<string,string>>>().ImplementedBy<OrgTransformToPair>().LifeStyle.Transient);
            container.Register(Component.For<IOlTransformArray<IEnumerable<object[]>>>().ImplementedBy<OlTransformToObjects>().LifeStyle.Transient);
        }
    }
}
