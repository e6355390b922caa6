/*
 * Binding surface for a usage screen: the usage text plus commands to diagnose, open the log, open
 * the log folder, copy the log path and close. RefreshCommandStates updates which commands are
 * enabled.
 */
using braraVio.Launcher.Contracts.UIInfrastructure.Commands;


namespace braraVio.Launcher.Contracts.UIInfrastructure.ViewModels;


public interface IUsageViewModel
{
    string UsageText { get; set; }
    IDiagnoseCommand DiagnoseCommand { get; set; }
    IOpenLogCommand OpenLogCommand { get; set; }
    IOpenLogFolderCommand OpenLogFolderCommand { get; set; }
    ICopyLogPathCommand CopyLogPathCommand { get; set; }
    ICloseCommand CloseCommand { get; set; }
    void RefreshCommandStates();
}
