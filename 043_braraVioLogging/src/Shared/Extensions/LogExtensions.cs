/*
 * Logs messages tagged with the calling member's name, which the compiler supplies through
 * CallerMemberName.
 */
using Microsoft.Extensions.Logging;
using System;
using System.Runtime.CompilerServices;

namespace braraVio.Logging.Shared.Extensions;

/// <summary>Log calls that name the calling method ("method") beside the message.</summary>
public static class LogExtensions
{
    /// <summary>
    /// Information level: LogInfo("done") called from a method Save writes "[Save] done".
    /// </summary>
    public static void LogInfo(this ILogger logger, string message, [CallerMemberName] string method = "")
        => logger.LogInformation("[{method}] {message}", method, message);

    /// <summary>
    /// Error level, with the exception attached.
    /// </summary>
    public static void LogException(this ILogger logger, string message, Exception exception, [CallerMemberName] string method = "")
        => logger.LogError(exception, "[{method}] {message}", method, message);
}
