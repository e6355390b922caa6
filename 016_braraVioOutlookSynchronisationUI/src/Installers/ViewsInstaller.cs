/*
 * Registers FilingView by its concrete type as transient, so each resolution builds a new view.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Controls;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class ViewsInstaller
    {
        public static IServiceCollection ViewsInstall(this IServiceCollection services) =>
            services.AddTransient<FilingView>();
    }
}
