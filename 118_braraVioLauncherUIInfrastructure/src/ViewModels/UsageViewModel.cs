/*
 * Exposes the help dialog's commands and usage text for binding. RefreshCommandStates lets callers
 * make bound controls re-query the log-related commands after the logging settings change.
 */
using System.Runtime.CompilerServices;

using braraVio.Launcher.Contracts.Services.Builders;
using braraVio.Launcher.Contracts.UIInfrastructure.Commands;

using braraVio.Launcher.UIInfrastructure.Components;

namespace braraVio.Launcher.UIInfrastructure.ViewModels
{
    /// <summary>
    /// View model for the help dialog; the container hands in the registered commands and the
    /// usage text builder.
    /// </summary>
    internal sealed class UsageViewModel : Notifier, Contracts.UIInfrastructure.ViewModels.IUsageViewModel
    {
        /// <summary>
        /// The usage text is built once here through textBuilder.ShowUsage(); later changes in what
        /// it would return are not picked up.
        /// </summary>
        public UsageViewModel(IDiagnoseCommand diagnoseCommand, IOpenLogCommand openLogCommand, IOpenLogFolderCommand openLogFolderCommand,
                              ICopyLogPathCommand copyLogPathCommand, ICloseCommand closeCommand, ITextBuilder textBuilder)
            => (DiagnoseCommand, OpenLogCommand, OpenLogFolderCommand, CopyLogPathCommand, CloseCommand, UsageText)
             = (diagnoseCommand, openLogCommand, openLogFolderCommand, copyLogPathCommand, closeCommand, textBuilder.ShowUsage());

        private string _usageText;
        /// <summary>
        /// Assigns the field directly instead of going through SetProperty, so setting it raises no
        /// PropertyChanged.
        /// </summary>
        public string UsageText { get => _usageText; set => _usageText = value; }

        public IDiagnoseCommand DiagnoseCommand { get; set; }
        public IOpenLogCommand OpenLogCommand { get; set; }
        public IOpenLogFolderCommand OpenLogFolderCommand { get; set; }
        public ICopyLogPathCommand CopyLogPathCommand { get; set; }
        public ICloseCommand CloseCommand { get; set; }

        /// <summary>
        /// Only the three commands whose CanExecute reads the log options are notified; Diagnose
        /// and Close are always executable.
        /// </summary>
        public void RefreshCommandStates()
        {
            OpenLogCommand.OnCanExecuteChanged();
            OpenLogFolderCommand.OnCanExecuteChanged();
            CopyLogPathCommand.OnCanExecuteChanged();
        }
    }
}
