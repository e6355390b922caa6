/*
 * Registers the braraVio-side repositories in the dependency-injection container, all with
 * singleton lifetime, and returns the same collection so calls can be chained. The concrete
 * BraraVioRepository is registered before the two interface entries whose factory lambdas resolve
 * it.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.DataAccess.Repositories.BraraVio;

namespace braraVio.Outlook.Synchronisation.DataAccess.Installers;

public static class BraraVioRepositoriesInstaller
{
    public static IServiceCollection BraraVioRepositoriesInstall(this IServiceCollection services)
    {
        // BraraVioRepository is registered once and both interfaces resolve to that instance, so
        // they share its state.
        return services
            .AddSingleton<IOrgFeatureRepository, OrgFeatureRepository>()
            .AddSingleton<IOrgActivityRepository, OrgActivityRepository>()
            .AddSingleton<BraraVioRepository>()
            .AddSingleton<IBraraVioRepository>(sp => sp.GetRequiredService<BraraVioRepository>())
            .AddSingleton<IBraraVioBaseRepository>(sp => sp.GetRequiredService<BraraVioRepository>());
    }
}
