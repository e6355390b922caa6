using braraVio.Logging.Contracts.Models.DTO;
using braraVio.Logging.Services.Cores;
using Microsoft.Extensions.Logging;
using System;

namespace braraVio.Logging.Services.Loggers;

/// <summary>
/// Writes one line per entry: time, level, application and version, category and message, then the
/// exception with its stack trace.
/// </summary>
internal sealed class FileLogger(string category, FileLogCore core, ILogContext context) : ILogger
{
    public IDisposable BeginScope<TState>(TState state) where TState : notnull => null;

    public bool IsEnabled(LogLevel logLevel) => logLevel != LogLevel.None && core.Options.Enabled;

    public void Log<TState>(LogLevel logLevel, EventId eventId, TState state, Exception exception, Func<TState, Exception, string> formatter)
    {
        if (!IsEnabled(logLevel))
            return;

        var line = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} [{logLevel}] [{context.AppName} {context.AppVersion}] {category} {formatter(state, exception)}";
        if (exception is not null)
            line += Environment.NewLine + exception;

        core.Write(line);
    }
}
