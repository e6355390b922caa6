using Autofac;
using braraVio.Licensing.Contracts;

namespace braraVio.Licensing.SqlProvider {
    public class IoCModule : Module {
        /// <summary>
        /// Load all custom types
        /// </summary>
        /// <param name="builder">The <see cref="ContainerBuilder"/> to handle the registrations.</param>
        protected override void Load(ContainerBuilder builder) {
            // Default Autofac lifetime applies, so each resolution yields a new context instance.
            builder.RegisterType<LicensingDataContext>().AsSelf();
            // Registered both as the interface and as itself, so consumers can resolve either the
            // shared contract or the concrete facade.
            builder.RegisterType <LicensingDataFacade>().As<ILicensingDataFacade>().AsSelf();
        }
    }
}
