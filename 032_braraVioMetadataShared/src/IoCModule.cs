/*
 * Autofac module that registers the shared metadata context, the tenant and the persisted variable
 * types. SharedMetadataContext and PersistedVariable can be resolved by interface or by concrete
 * type; Tenant can be resolved only as ITenant.
 */
using Autofac;
using braraVio.Data.Contracts.Entity;
using braraVio.Metadata.Contracts;

namespace braraVio.Metadata.Shared
{
	public class IoCModule : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<SharedMetadataContext>()
                   .As<ISharedMetadataContext>()
                   .AsSelf()
                   ;


            builder.RegisterType<Tenant>()
                   .As<ITenant>();

			builder.RegisterType<PersistedVariable>()
				.As<IPersistedVariable>()
				.AsSelf()
				;
		}
    }
}
