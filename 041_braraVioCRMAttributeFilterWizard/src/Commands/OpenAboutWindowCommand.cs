/*
 * Opens a new modeless About window each time the command runs, so repeated runs open more
 * windows. The command is always enabled. Exceptions from creating or showing the window are
 * logged and shown in an error box instead of propagating.
 */
using log4net;

using braraVio.CRM.AttributeFilterWizard.UI.Windows;

using System;
using System.Reflection;
using System.Windows;

namespace braraVio.CRM.AttributeFilterWizard.UI.Commands {
    internal class OpenAboutWindowCommand : RelayCommand {
        public OpenAboutWindowCommand() {

            // The command parameter is ignored.
            this.ExecuteProp = new Action<object>((x) => { OpenWindow(); });
            this.CanExecuteProp = new Predicate<object>((x) => { return this.CanExecute(); });
        }

        private readonly static ILog _log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private void OpenWindow() {
            try {
                AboutWindow wnd = new AboutWindow();
                // Show returns at once, so the main window stays usable.
                wnd.Show();
            } catch (Exception exc) {
                _log.Error(exc.ToString());
                // The message holds the exception text and inner exception, without the stack
                // trace.
                _ = MessageBox.Show(exc.Message + Environment.NewLine + exc.InnerException,
                                    UI.Resources.Localization.Strings.AppTitle,
                                    MessageBoxButton.OK,
                                    MessageBoxImage.Error);
            }
        }

        private bool CanExecute() {
            return true;
        }
    }
}
