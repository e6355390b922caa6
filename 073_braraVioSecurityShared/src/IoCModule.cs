/*
 * Registers the security classes with an Autofac container under the contracts they are resolved
 * by. SessionInfo is the registration that runs code on activation, stamping each resolved session
 * with its environment ids.
 */
using Autofac;

using braraVio.Data.Contracts;
using braraVio.Security.Contracts;
using braraVio.Security.Data;

using System.Diagnostics;

using IUser = braraVio.Data.Contracts.Entity.IUser;

namespace braraVio.Security.Shared
{
    public class IoCModule : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterType<SecurityContext>()
                   .OnPreparing(e =>
                   {
                       //Do nothing yet
                   }
                   )
                   .As<ISecurityContext>();

            builder.RegisterType<User>()
                   .As<IUser>();

            builder.RegisterType<Permission>()
                   .As<IPermission>();

            // AsSelf allows resolving the concrete SessionInfo as well as ISessionInfo, and either
            // way the OnActivating handler runs.
            builder.RegisterType<SessionInfo>()
                   .OnActivating(c =>
                   {
                       var sessionInfo = c.Instance;

                       // This runs after construction, so each resolved instance records the
                       // AppDomain and process it was created in.
                       sessionInfo.AppDomainId = System.AppDomain.CurrentDomain.Id;
                       sessionInfo.ProcessId = Process.GetCurrentProcess().Id;
                   })
                   .As<ISessionInfo>()
                   .AsSelf();
        }
    }
}
