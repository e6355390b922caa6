/*
 * Severity levels for diagnostic findings. Error is an alias with the same value as Critical, so
 * the two compare equal.
 */
namespace braraVio.Launcher.Contracts.Enums;

public enum DiagnosticSeverity
{
    Info,
    Warning,
    Critical,
    Error = Critical
}
