/*
 * Builds the app configuration from JSON files beside the executing assembly. The constructor
 * builds the configuration once from a base file and a file for a fixed configuration name; each
 * GetAppConfig call resolves the config object from the container, fills null interface-typed
 * sections from it, binds the JSON values onto it and expands environment variables in the log
 * file path.
 */
using Microsoft.Extensions.Configuration;
using Microsoft.Extensions.DependencyInjection;
using braraVio.Tools.Pdf.Contracts.Services.Providers;
using braraVio.Tools.Pdf.Contracts.Models.Config;
using braraVio.Tools.Pdf.Shared.Constants;

namespace braraVio.Tools.Pdf.Services.Providers;

internal class JsonConfigurations : IJsonConfigurations
{
	private IServiceProvider _provider;

    private readonly IConfiguration _configuration;

	public JsonConfigurations(IServiceProvider provider)
	{
		_provider = provider;
		_configuration = GetConfiguration();
	}

    public IAppConfig GetAppConfig()
    {
        var config = _provider.GetRequiredService<IAppConfig>();
        // The binder cannot create the interface-typed sections, so they come from the container.
        config.Metadata ??= _provider.GetRequiredService<IMetadataSection>();
        config.Logging ??= _provider.GetRequiredService<braraVio.Logging.Contracts.Models.Config.ILoggingSection>();
        _configuration.Bind(instance: config);
        var logOptions = config.Logging?.File;
        // Only a non-blank path is expanded, e.g. %TEMP% inside it becomes that variable's value;
        // unknown variables stay as written.
        if (logOptions != null && !string.IsNullOrWhiteSpace(value: logOptions.Path))
        {
            logOptions.Path = Environment.ExpandEnvironmentVariables(name: logOptions.Path);
        }
        return config;
    }

    private static IConfiguration GetConfiguration()
    {
        var curConfiguration = GetCurrentConfiguration();
        var configurationsPath = GetConfigurationsPath();
        var builder = GetBuilder(configuration: curConfiguration, path: configurationsPath);
        return builder.Build();
    }

    private static string GetCurrentConfiguration()
    {
        // Fixed, so the second JSON file is always the one for this name.
        return "Release";
    }

    private static string GetConfigurationsPath()
    {
        return GetComConfigurationsPath();
    }

    /// <exception cref="InvalidOperationException"></exception>
    /// <exception cref="NullReferenceException"></exception>
    private static string GetComConfigurationsPath()
    {
        var location = System.Reflection.Assembly.GetExecutingAssembly().Location;
        // Location is empty for an assembly loaded without a file, which throws; a root path has
        // no directory name and throws too.
        return !string.IsNullOrWhiteSpace(value: location)
            ? Path.GetDirectoryName(path: location) ?? throw new NullReferenceException(message: "GetComConfigurationsPath")
            : throw new InvalidOperationException(message: "COM assembly location is empty.");
    }

    private static IConfigurationBuilder GetBuilder(string configuration, string path)
    {
        // Both files are optional, so missing files give empty values; keys in the second file
        // override the same keys in the base file.
        return new ConfigurationBuilder()
                .SetBasePath(basePath: path)
                .AddJsonFile(path: ConfigFiles.BaseJson, optional: true, reloadOnChange: true)
                .AddJsonFile(path: ConfigFiles.GetJsonFile(configuration: configuration), optional: true, reloadOnChange: true);
    }
}
