/*
 * Registers MailBuilder as the IMailBuilder implementation with transient lifetime, so each
 * resolution yields a new instance, and hands back the same collection so further registrations
 * can be chained.
 */
using JetBrains.Annotations;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Builders;
using braraVio.Outlook.Synchronisation.Managers.Builders;

namespace braraVio.Outlook.Synchronisation.Managers.Installers
{
    [UsedImplicitly]
    public static class BuildersInstaller
    {
        /// <summary>
        /// Builderses the install.
        /// </summary>
        /// <param name="services">The services.</param>
        public static IServiceCollection BuildersInstall(this IServiceCollection services)
        {
            return services.AddTransient<IMailBuilder, MailBuilder>();
        }
    }
}
