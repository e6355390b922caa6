/*
 * Registers ComReleasePool as the transient IComReleasePool, so each consumer gets its own stack
 * of pooled objects, while the protected-object set inside ComReleasePool is static and shared by
 * all of them.
 */
using JetBrains.Annotations;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.Managers.Interops;

namespace braraVio.Outlook.Synchronisation.Managers.Installers
{
    [UsedImplicitly]
    public static class PoolsInstaller
    {
        /// <summary>
        /// Poolses the install.
        /// </summary>
        /// <param name="services">The services.</param>
        public static IServiceCollection PoolsInstall(this IServiceCollection services)
        {
            return services.AddTransient<IComReleasePool, ComReleasePool>();
        }
    }
}
