/*
 * Registers ReadOnlyCompositeDataType as a singleton IReadOnlyCompositeDataType, so every
 * drag-and-drop component resolved from the container shares one instance.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Components.DragDrop;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Components.DragDrop;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class DragDropsInstaller
    {
        public static IServiceCollection DragDropsInstall(this IServiceCollection services)
        {
            return services
                .AddSingleton<IReadOnlyCompositeDataType, ReadOnlyCompositeDataType>();
        }
    }
}
