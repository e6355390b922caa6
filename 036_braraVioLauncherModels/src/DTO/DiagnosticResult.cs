/*
 * Carries one diagnostic's severity, optional message and suggested solutions through
 * IDiagnosticResult.
 */
using braraVio.Launcher.Contracts.Enums;
using braraVio.Launcher.Contracts.Models.DTO;

namespace braraVio.Launcher.Models.DTO;

internal class DiagnosticResult : IDiagnosticResult
    {
    public DiagnosticSeverity Severity { get; set; }
    public string? Message { get; set; }
    /// <summary>
    /// Starts empty, so it is non-null until reassigned.
    /// </summary>
    public List<string> Solutions { get; set; } = [];
    }
