using braraVio.Logging.Contracts.Models.DTO;
using braraVio.Logging.Services.Cores;
using Microsoft.Extensions.Logging;

namespace braraVio.Logging.Services.Loggers;

/// <summary>The Microsoft.Extensions.Logging provider that writes every category to the log file.</summary>
[ProviderAlias("File")]
internal sealed class FileLoggerProvider(FileLogCore core, ILogContext context) : ILoggerProvider
{
    public ILogger CreateLogger(string categoryName) => new FileLogger(categoryName, core, context);

    public void Dispose()
    {
    }
}
