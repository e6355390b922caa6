namespace braraVio.Logging.Contracts.Models.Config;

/// <summary>The "Logging" section of the application's configuration.</summary>
public interface ILoggingSection
{
    ILogFileOptions File { get; set; }
}
