/*
 * Presents an error for display, exposing its message and a command that copies that message to
 * the clipboard.
 */
using braraVio.Outlook.Synchronisation.API.Interfaces.Common.Exceptions;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands;
using System.Windows;
using System.Windows.Input;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    internal sealed class ErrorContext : Components.NotifierOld, IErrorContext
    {
        public ErrorContext()
        {
            // The command's CanExecuteCallback returns true unconditionally, so the copy command
            // is always enabled.
            CopyToClipboardCommand = new RelayCommand
            {
                CanExecuteCallback = o => true,
                ExecuteCallback = OnCopyToClipboard
            };
        }

        public IOrgErrorsAndWarnings Exception { get; set; }
        /// <summary>
        /// Message reads through Exception on every access, so Exception must be set first; while
        /// it is null, reading Message throws a NullReferenceException.
        /// </summary>
        public string Message => Exception.Message;

        public ICommand CopyToClipboardCommand { get; }

        private void OnCopyToClipboard(object argument)
        {
            Clipboard.SetText(Message);
        }
    }
}
