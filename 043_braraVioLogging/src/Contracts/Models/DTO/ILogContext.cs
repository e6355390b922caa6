namespace braraVio.Logging.Contracts.Models.DTO;

/// <summary>The application that writes the log; each log line names it.</summary>
public interface ILogContext
{
    string AppName { get; set; }

    string AppVersion { get; set; }
}
