using braraVio.Logging.Contracts.Models.Config;
using braraVio.Logging.Contracts.Services.Providers;
using braraVio.Logging.Models.Config;
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using System;
using System.IO;

namespace braraVio.Logging.Services.Providers;

/// <summary>
/// Binds the application's config object (T from the container) to Files\configurations.json and
/// Files\configurations.Release.json in the given folder; both are optional and the later wins.
/// The config is read once and the same object is handed out afterwards.
/// </summary>
internal class JsonConfigurations<T>(IServiceProvider provider, string baseDirectory) : IJsonConfigurations<T>
    where T : class, IAppConfig
{
    internal const string FilesFolder = "Files";
    internal const string BaseJson = "configurations.json";
    internal const string Configuration = "Release";

    private readonly object _lock = new();
    private T _config;

    public T GetAppConfig()
    {
        lock (_lock)
        {
            if (_config is not null)
                return _config;

            var config = provider.GetRequiredService<T>();

            // The binder cannot create the interface-typed sections itself, so empty ones are
            // filled with the registered defaults first.
            config.Logging ??= provider.GetService<ILoggingSection>() ?? new LoggingSection();
            config.Logging.File ??= new LogFileOptions();

            new ConfigurationBuilder()
                .SetBasePath(baseDirectory)
                .AddJsonFile(Path.Combine(FilesFolder, BaseJson), optional: true, reloadOnChange: false)
                .AddJsonFile(Path.Combine(FilesFolder, $"configurations.{Configuration}.json"), optional: true, reloadOnChange: false)
                .Build()
                .Bind(config);

            // A path such as %TEMP%\braraVio\orgLauncher.log is expanded here.
            var file = config.Logging.File;
            if (!string.IsNullOrWhiteSpace(file.Path))
                file.Path = Environment.ExpandEnvironmentVariables(file.Path);

            return _config = config;
        }
    }
}
