/*
 * Registers an open generic mapping, so any IFastObservableCollection<T> resolves to a new
 * FastObservableCollection<T>.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.BindableCollections.ObservableCollections;
using braraVio.Outlook.Synchronisation.UIInfrastructure.BindableCollections.ObservableCollections;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Installers
{
    public static class ObservableCollectionsInstaller
    {
        /// <summary>
        /// Using typeof on the open generics covers every element type without a registration per
        /// type.
        /// </summary>
        public static IServiceCollection ObservableCollectionsInstall(this IServiceCollection services) =>
            services.AddTransient(typeof(IFastObservableCollection<>), typeof(FastObservableCollection<>));
    }

}
