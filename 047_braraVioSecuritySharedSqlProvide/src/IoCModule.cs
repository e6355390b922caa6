/*
 * Autofac registrations for this provider: the security facade and both data contexts, with the
 * facade and authentication context also resolvable through their interfaces.
 */
using Autofac;
using braraVio.Security.Contracts;

namespace braraVio.Security.Shared.SqlProvider
{
    public class IoCModule : Autofac.Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<SecurityDataFacade>().AsSelf().As<ISecurityDataFacade>();
            builder.RegisterType<SecurityDataContext>().AsSelf();
            builder.RegisterType<AuthenticationDataContext>().AsSelf().As<IAuthenticationContext>();
        }
    }
}
