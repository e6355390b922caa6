/*
 * Registers MailController as the transient IMailController implementation, so the container
 * builds a fresh instance on every resolution, and returns the same service collection so this
 * call can be chained with other registrations.
 */
using JetBrains.Annotations;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Controllers;
using braraVio.Outlook.Synchronisation.Managers.Controllers;

namespace braraVio.Outlook.Synchronisation.Managers.Installers
{
    [UsedImplicitly]
    public static class ControllersInstaller
    {
        /// <summary>
        /// Controllerses the install.
        /// </summary>
        /// <param name="services">The services.</param>
        public static IServiceCollection ControllersInstall(this IServiceCollection services)
        {
            return services.AddTransient<IMailController, MailController>();
        }
    }
}
