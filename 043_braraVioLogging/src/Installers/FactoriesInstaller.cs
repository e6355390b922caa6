using Microsoft.Extensions.DependencyInjection;

namespace braraVio.Logging.Installers;

public static class FactoriesInstaller
{
    /// <summary>Registers the logger factory and ILogger&lt;T&gt;.</summary>
    public static IServiceCollection FactoriesInstall(this IServiceCollection services)
        => services.AddLogging();
}
