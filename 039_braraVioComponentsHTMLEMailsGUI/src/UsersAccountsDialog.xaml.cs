/*
 * Lists every database user as "Name (FullName)" and applies account actions to the selected one.
 * Init fills the display list UserDoubleNames and the list _users in the same loop, so
 * SelectedUserIndex points to the same user in both. Edit opens AccountDialog for that user;
 * Delete asks for confirmation and then removes the user's account properties. IsCstm selects the
 * custom account variant for both actions.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using log4net;
using System.Reflection;
using braraVio.Components.HTMLEMails.Setting;

namespace braraVio.Components.HTMLEMails.GUI
{
    using GlobalConst = braraVio.Components.HTMLEMails.Setting.GlobalConst;
    using Interop = braraVio.Interop.DbServer;

    /// <summary>
    /// Interaktionslogik für UsersAccountsDialog.xaml
    /// </summary>
    public partial class UsersAccountsDialog : Window
    {
        private static readonly ILog _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        Interop.Database _odb;
        List<Interop.User> _users;
        /// <summary>
        /// Selected property
        /// </summary>
        public int SelectedUserIndex { get; set; } = -1;
        /// <summary>
        /// Opens a new window to configure user account
        /// </summary>
        /// <param name="odb"></param>
        public UsersAccountsDialog(Interop.Database odb)
        {
            InitializeComponent();
            this.DataContext = this;
            Init(odb);
        }
        /// <summary>
        /// Is CSTM_Properties
        /// </summary>
        public bool IsCstm { get; set; }
        /// <summary>
        /// Public property for displaying on the list
        /// </summary>
        public List<string> UserDoubleNames { get; set; }
        /// <summary>
        /// C'tor helper
        /// </summary>
        /// <param name="odb"></param>
        private void Init(Interop.Database odb)
        {
            _odb = odb;
            SetUserDoubleNames();
        }
        /// <summary>
        /// Private methode to get every user in the DB
        /// </summary>
        private void SetUserDoubleNames()
        {
            // Both lists are rebuilt together in the same order; this keeps an index valid for
            // both.
            UserDoubleNames = new List<string>();
            _users = new List<Interop.User>();
            foreach (Interop.User user in _odb.Users)
            {
                string ud = user.Name;
                string fn = user.FullName;
                // A missing full name is shown as "Unbekannt": user "mm" without a full name is
                // listed as "mm (Unbekannt)".
                ud = ud + " (" + (fn ?? "Unbekannt") + ")";
                UserDoubleNames.Add(ud);
                _users.Add(user);
            }
        }
        private Interop.Users SetUsers(Interop.Database odb)
        {
            return odb.Users;
        }
        #region Command Library

        private void EditCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // An index of -1 means nothing is selected, so the command does nothing.
            if (SelectedUserIndex < 0) return;
            Interop.User user = _users[SelectedUserIndex];
            var dialog = new AccountDialog("User", _odb, user, IsCstm);
            dialog.ShowDialog();
        }
        #endregion
        private void DeleteCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            if (SelectedUserIndex < 0) return;
            Interop.User user = _users[SelectedUserIndex];
            // No is the preselected answer, and anything other than Yes leaves the properties
            // untouched.
            if (MessageBox.Show("Wollen Sie wirklich die " + (IsCstm ? "CSTM-" : "") + "Konto-Einstellung von Benutzer " + user.Name + " löschen?", GlobalConst.TitlePrefix, MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) == MessageBoxResult.No)
                return;
            // IsCstm decides whether the custom or the regular account settings of the user are
            // deleted.
            Account.DeleteUserProperties(user, IsCstm);
            MessageBox.Show((IsCstm ? "CSTM-" : "") + "Konto-Einstellung von Benutzer " + user.Name + " wurde erfolgreich gelöscht.", GlobalConst.TitlePrefix, MessageBoxButton.OK, MessageBoxImage.Information);
        }

        private void ExitCommand_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            this.Close();
        }
    }
}
