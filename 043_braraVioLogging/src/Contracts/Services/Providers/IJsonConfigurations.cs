using braraVio.Logging.Contracts.Models.Config;

namespace braraVio.Logging.Contracts.Services.Providers;

/// <summary>Reads the application's configuration from its JSON files.</summary>
public interface IJsonConfigurations<T> where T : IAppConfig
{
    T GetAppConfig();
}
