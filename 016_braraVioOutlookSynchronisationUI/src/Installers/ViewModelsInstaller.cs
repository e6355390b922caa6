/*
 * Registers NotifyIconPresenter as one INotifyIconPresenter shared by every consumer for the
 * container's lifetime.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.NotificationArea;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class ViewModelsInstaller
    {
        public static IServiceCollection ViewModelsInstall(this IServiceCollection services) =>
            services.AddSingleton<INotifyIconPresenter, NotifyIconPresenter>();
    }

}
