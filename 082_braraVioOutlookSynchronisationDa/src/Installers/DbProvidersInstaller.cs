/*
 * Two extension methods register the data-access providers with different lifetimes.
 * DatabaseProvider is transient, so each resolve yields a fresh instance with its own Init state.
 * SessionProvider is a singleton, so every consumer shares one set of sessions and event
 * subscribers.
 */
using Microsoft.Extensions.DependencyInjection;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.DataAccess.Providers;

namespace braraVio.Outlook.Synchronisation.DataAccess.Installers
{
    public static class DbProvidersInstaller
    {
        public static IServiceCollection DbProvidersInstall(this IServiceCollection collection)
        {
            return collection
                .AddTransient<IDatabaseProvider, DatabaseProvider>();
        }
    }

    public static class SessionProvidersInstaller
    {
        public static IServiceCollection SessionProvidersInstall(this IServiceCollection collection)
        {
            return collection
                .AddSingleton<ISessionProvider, SessionProvider>();
        }
    }
}
