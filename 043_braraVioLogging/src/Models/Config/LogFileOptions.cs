using braraVio.Logging.Contracts.Models.Config;

namespace braraVio.Logging.Models.Config;

internal class LogFileOptions : ILogFileOptions
{
    /// <summary>Without a configured path the log goes to braraVio\braraVio.log in the temp folder.</summary>
    public bool Enabled { get; set; } = true;

    public string Path { get; set; } = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "braraVio", "braraVio.log");
}
