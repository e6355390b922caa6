/*
 * Exposes one shared copy-to-clipboard command that bindings can reference statically. It accepts
 * only a string parameter and ignores clipboard failures.
 */
using System;
using System.Windows;
using System.Windows.Input;

namespace braraVio.ePost.Contracts
{
    public static class StaticCommands
    {
        private static void OnCopyToClipboardCommandExecuted(object parameter)
        {
            // Any parameter that is not a string, including null, throws NotImplementedException.
            if (!(parameter is string text))
                throw new NotImplementedException("implement me");

            try
            {
                // Clipboard.SetText can throw, for example when another process holds the
                // clipboard; the exception is caught and discarded, so a failed copy gives no
                // feedback.
                Clipboard.SetText(text);
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Created once when the type is initialized and shared by every binding.
        /// </summary>
        private static readonly ICommand _copyToClipboardCommand = new RelayCommand
        {
            CanExecuteCallback = p => true, ExecuteCallback = p =>
            {
                OnCopyToClipboardCommandExecuted(p);
            }
        };

        public static ICommand CopyToClipboardCommand
        {
            get { return _copyToClipboardCommand; }
        }
    }
}
