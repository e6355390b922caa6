using System.Runtime.CompilerServices;

using braraVio.Launcher.Contracts.UIInfrastructure.Commands;

using braraVio.Launcher.UIInfrastructure.Components;

namespace braraVio.Launcher.UIInfrastructure.ViewModels
{
    /// <summary>
    /// View model for the help dialog; the command properties are settable and nothing here assigns
    /// them, so they must be set before use.
    /// </summary>
    internal sealed class UsageViewModel : Notifier, Contracts.UIInfrastructure.ViewModels.IUsageViewModel
    {
        private string _usageText;
        public string UsageText { get => _usageText; set => _usageText = value; }

        public IDiagnoseCommand DiagnoseCommand { get; set; }
        public IOpenLogCommand OpenLogCommand { get; set; }
        public IOpenLogFolderCommand OpenLogFolderCommand { get; set; }
        public ICopyLogPathCommand CopyLogPathCommand { get; set; }
        public ICloseCommand CloseCommand { get; set; }

        /// <summary>
        /// Re-evaluates only the three log commands, because only their availability depends on the
        /// log file options; each must be non-null here.
        /// </summary>
        public void RefreshCommandStates()
        {
            OpenLogCommand.OnCanExecuteChanged();
            OpenLogFolderCommand.OnCanExecuteChanged();
            CopyLogPathCommand.OnCanExecuteChanged();
        }
    }
}
