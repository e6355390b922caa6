/*
 * Wraps an exception for binding, exposing its message and an always-enabled command that copies
 * that message to the system clipboard.
 */
using System;
using System.Windows;
using System.Windows.Input;
using braraVio.ePost.Contracts;

namespace braraVio.ePost.Filing.Contexts
{
    public sealed class ErrorContext:NotificationObject
    {
        public ErrorContext(Exception ex)
        {
            Exception = ex;
            CopyToClipboardCommand = new RelayCommand
            {
                CanExecuteCallback = _ => true,
                ExecuteCallback = OnCopyToClipboard
            };
        }

        private void OnCopyToClipboard(object? argument)
        {
            // Message is read when the command runs, so the text copied follows whatever Exception
            // was assigned last.
            Clipboard.SetText(Message);
        }

        public Exception Exception { get; set; }
        public string Message => Exception.Message;

        public ICommand CopyToClipboardCommand { get; private set; }
    }
}
