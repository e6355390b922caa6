/*
 * Registers the Outlook-side repositories as singletons. The concrete OutlookRepository is
 * registered once, and both IOutlookRepository and IOutlookBaseRepository resolve to that same
 * instance through factory lambdas. The contact and appointment item repositories each get their
 * own single instance.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook;

namespace braraVio.Outlook.Synchronisation.DataAccess.Installers;

public static class OutlookRepositoriesInstaller
{
    public static IServiceCollection OutlookRepositoriesInstall(this IServiceCollection services)
    {
        return services
            .AddSingleton<OutlookRepository>()
            .AddSingleton<IOutlookRepository>(sp => sp.GetRequiredService<OutlookRepository>())
            .AddSingleton<IOutlookBaseRepository>(sp => sp.GetRequiredService<OutlookRepository>())
            .AddSingleton<IOlContactItemRepository, OlContactItemRepository>()
            .AddSingleton<IOlAppointmentItemRepository, OlAppointmentItemRepository>();
    }
}
