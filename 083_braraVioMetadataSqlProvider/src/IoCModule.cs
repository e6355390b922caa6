/*
 * Registers the shared metadata facade and metadata data context with an Autofac container when
 * this module loads.
 */
using Autofac;
using braraVio.Data.SqlProvider;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.SqlProvider
{
    public class IoCModule : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Resolvable both through its interface and as its concrete type.
            builder.RegisterType<SharedMetadataFacade>().As<ISharedMetadataFacade>().AsSelf();
            builder.RegisterType<MetadataDataContext>().AsSelf();
        }
    }
}
