/*
 * Carries one diagnostic finding: a severity level, a message and a mutable list of suggested
 * solutions.
 */
using System.Collections.Generic;
using braraVio.Launcher.Contracts.Enums;

namespace braraVio.Launcher.Contracts.Models.DTO;

public interface IDiagnosticResult
{
    DiagnosticSeverity Severity { get; set; }
    string Message { get; set; }
    List<string> Solutions { get; set; } 
}
