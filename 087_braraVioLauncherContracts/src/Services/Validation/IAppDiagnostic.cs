/*
 * Checks the installation registered under a ProgId and returns one diagnostic result.
 */
using braraVio.Launcher.Contracts.Models.DTO;

namespace braraVio.Launcher.Contracts.Services.Validation;

public interface IAppDiagnostic
{
    IDiagnosticResult CheckInstallation(string progId);
}
