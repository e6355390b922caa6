/*
 * Shows a diagnostics report in a single parameterless call.
 */
namespace braraVio.Launcher.Contracts.Services.UI;

public interface IDiagnosticsNotificator
{
    void ShowReport();
}
