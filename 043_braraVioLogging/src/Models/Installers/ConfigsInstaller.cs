using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Models.Config;
using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Logging.Models.Installers;

public static class ConfigsInstaller
{
    /// <summary>
    /// Registers the logging section with its default file options; the JSON configuration fills
    /// them in (see ProvidersInstall), and the configured ILogFileOptions registered after this
    /// one wins.
    /// </summary>
    public static IServiceCollection ConfigsInstall(this IServiceCollection services)
        => services.AddTransient<ILoggingSection, LoggingSection>()
                   .AddTransient<ILogFileOptions, LogFileOptions>();
}
