/*
 * Code-behind for the interactive window. It restores and saves window placement through user
 * settings, filters two numeric text boxes and copies password box contents into the view model.
 * Typed and pasted input for LimitUserMarks and DocumentsPerCall both go through IsInputAllowed,
 * so only strings made entirely of digits get in; the DocumentsPerCall handlers also beep on a
 * rejection. The password handlers read the view model from DataContext and do nothing when it is
 * not a MainViewModel.
 */
using System.ComponentModel;
using System.Security;
using System.Text.RegularExpressions;
using System.Media;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using braraVio.SqlExport.Gui.Properties;
using braraVio.SqlExport.Gui.ViewModels;
using TextBox = System.Windows.Controls.TextBox;

namespace braraVio.SqlExport.Gui
{
    /// <summary>
    ///     Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
        private static readonly Regex _regex = new Regex(@"[^0-9.-]+");

        /// <summary>
        /// Matches one or more digits and nothing else. For example, "42" passes, while "-1", "4.2"
        /// and the empty string fail.
        /// </summary>
        private readonly Regex _numericValidator = new Regex(@"^[0-9]+$");

        public MainWindow()
        {
            InitializeComponent();
            ApplyUserSettings();

            // Placement is written and saved on Closing, while Left, Top, Width and Height still
            // hold the window's current values.
            Closing += delegate
            {
                Settings.Default.MainWindowLeft = Left;
                Settings.Default.MainWindowTop = Top;
                Settings.Default.MainWindowWidth = Width;
                Settings.Default.MainWindowHeight = Height;

                Settings.Default.Save();
            };
        }

        private void ApplyUserSettings()
        {
            // Window Settings
            var left = Settings.Default.MainWindowLeft;
            // A NaN setting leaves the XAML value in place, and each of the four values is checked
            // on its own.
            if (!double.IsNaN(left))
                Left = left;

            var top = Settings.Default.MainWindowTop;
            if (!double.IsNaN(top))
                Top = top;

            var width = Settings.Default.MainWindowWidth;
            if (!double.IsNaN(width))
                Width = width;

            var height = Settings.Default.MainWindowHeight;
            if (!double.IsNaN(height))
                Height = height;
        }

        private void LimitUserMarks_OnPasting(object sender, DataObjectPastingEventArgs e)
        {
            // Non-text clipboard data is cancelled outright, before any text check.
            if (!e.DataObject.GetDataPresent(typeof(string))) {
                e.CancelCommand();
                return;
            }

            var text = (string) e.DataObject.GetData(typeof(string));
            if (!IsInputAllowed(text)) {
                e.CancelCommand();
            }
        }

        private void LimitUserMarks_OnPreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            // Setting Handled to true swallows the keystroke, so a rejected character never
            // reaches the text box.
            e.Handled = !IsInputAllowed(e.Text);
        }

        private bool IsInputAllowed(string text)
        {
            return _numericValidator.IsMatch(text);
        }

        /// <summary>
        /// Keeps the newest log line visible as text is appended.
        /// </summary>
        private void LogMessages_TextChanged(object sender, TextChangedEventArgs e)
        {
            LogMessages.ScrollToEnd();
        }

        private void OrgDbPassword_PasswordChanged(object sender, RoutedEventArgs e)
        {
            if (ViewModel == null) return;

            ViewModel.Password = ((PasswordBox) sender).SecurePassword;
        }

        private void PasswordBox_OnPasswordChanged(object sender, RoutedEventArgs args)
        {
            // This handler is shared by two boxes, which it tells apart by Name. Any other name
            // skips the copy and only revalidates.
            if (!(args.Source is PasswordBox p) || !(DataContext is MainViewModel vm))
                return;

            switch (p.Name) {
                case @"PasswordBox":
                    // A fresh SecureString is built from the plain Password on every change,
                    // replacing the previous one.
                    vm.SecurePassword = new SecureString();

                    foreach (var c in p.Password)
                        vm.SecurePassword.AppendChar(c);

                    break;
                case @"PasswordBox2":
                    vm.SecurePassword2 = new SecureString();

                    foreach (var c in p.Password)
                        vm.SecurePassword2.AppendChar(c);

                    break;
            }

            // Runs after either box changes, so validation sees the latest value of both.
            vm.ValidateUserPassword();
        }

        private void SqlPassword_PasswordChanged(object sender, RoutedEventArgs e)
        {
            if (ViewModel == null) return;

            ViewModel.TargetSqlUserPassword = ((PasswordBox) sender).SecurePassword;
        }

        private MainViewModel ViewModel => DataContext as MainViewModel;

        private void DocumentsPerCall_OnPreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            e.Handled = !IsInputAllowed(e.Text);
            // Unlike the LimitUserMarks handler, a rejected keystroke here also plays the
            // exclamation sound.
            if (e.Handled)
                SystemSounds.Exclamation.Play();
        }

        private void DocumentsPerCall_OnPasting(object sender, DataObjectPastingEventArgs e)
        {
            if (!e.DataObject.GetDataPresent(typeof(string))) {
                SystemSounds.Exclamation.Play();
                e.CancelCommand();
                return;
            }

            var text = (string) e.DataObject.GetData(typeof(string));
            if (IsInputAllowed(text))
                return;

            SystemSounds.Exclamation.Play();
            e.CancelCommand();
        }
    }
}
