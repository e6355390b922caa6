using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Launcher.UIInfrastructure.Installers
{
    public static class ViewModelsInstaller
    {
        /// <summary>
        /// Transient, so each resolve creates a new view model with its own commands.
        /// </summary>
        public static IServiceCollection ViewModelsInstall(this IServiceCollection services) => services
            .AddTransient<Contracts.UIInfrastructure.ViewModels.IUsageViewModel, ViewModels.UsageViewModel>();
    }
}
