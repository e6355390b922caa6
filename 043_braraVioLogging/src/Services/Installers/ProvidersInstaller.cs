using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Contracts.Services.Providers;
using braraVio.Logging.Services.Providers;
using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Logging.Services.Installers;

public static class ProvidersInstaller
{
    /// <summary>
    /// Registers the JSON configuration of the folder <paramref name="baseDirectory"/> and the log
    /// file options read from it, which the file logger and the log commands use.
    /// </summary>
    public static IServiceCollection ProvidersInstall<T>(this IServiceCollection services, string baseDirectory)
        where T : class, IAppConfig
        => services.AddSingleton<IJsonConfigurations<T>>(sp => new JsonConfigurations<T>(sp, baseDirectory))
                   .AddSingleton<ILogFileOptions>(sp => sp.GetRequiredService<IJsonConfigurations<T>>().GetAppConfig().Logging.File);
}
