using braraVio.Logging.Services.Loggers;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Extensions.DependencyInjection.Extensions;
using Microsoft.Extensions.Logging;

namespace braraVio.Logging.Installers;

public static class LoggingProvidersInstaller
{
    /// <summary>Adds logging with the file logger provider, so ILogger&lt;T&gt; writes to the log file.</summary>
    public static IServiceCollection LoggingProvidersInstall(this IServiceCollection services)
        => services.AddLogging(builder =>
            builder.Services.TryAddEnumerable(ServiceDescriptor.Singleton<ILoggerProvider, FileLoggerProvider>()));
}
