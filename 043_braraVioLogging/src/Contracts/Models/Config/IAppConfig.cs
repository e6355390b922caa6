namespace braraVio.Logging.Contracts.Models.Config;

/// <summary>
/// The application's configuration as read from its JSON files; each program adds its own sections.
/// </summary>
public interface IAppConfig
{
    ILoggingSection Logging { get; set; }
}
