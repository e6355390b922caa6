namespace braraVio.Logging.Contracts.Models.Config;

/// <summary>The "Logging:File" section: whether the log file is written, and where.</summary>
public interface ILogFileOptions
{
    bool Enabled { get; set; }

    string Path { get; set; }
}
