/*
 * A WPF window that previews one mail. The caller hands over the mail, the address lists and the
 * attachment paths through SetMail before the window loads. The Loaded handler then passes the
 * mail to the hosted WinForms Viewer and fills the header text boxes. Window position, size and
 * state are read through UserPreferences at construction and written back on closing. Construction
 * stops early when the runtime flag is false, so callers should check InitSuccessfull before using
 * the window.
 */
using Limilabs.Mail;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace braraVio.Components.MailViewer
{
    /// <summary>
    /// Interaktionslogik für LimiMailPreview.xaml
    /// </summary>
    public partial class LimiMailPreview : Window
    {
        private IMail _mail;
        public List<string> Recipients { get; private set; } = new List<string>();
        public List<string> CCs { get; private set; } = new List<string>();
        public List<string> BCCs { get; private set; } = new List<string>();
        /// <summary>
        /// Filled by SetMail. As an ObservableCollection it notifies bound views of each added
        /// item, unlike the three plain lists.
        /// </summary>
        public ObservableCollection<Attachment> Attachments { get; } = new ObservableCollection<Attachment>();

        public LimiMailPreview()
        {
            // On failure nothing is initialized, no Loaded handler is attached and InitSuccessfull
            // stays false.
            if (!RuntimePolicyHelper.LegacyV2RuntimeEnabledSuccessfully)
            {
                InitSuccessfull = false;
                return;
            }
            InitializeComponent();
            this.Loaded += LimiMailPreview_Loaded;
            InitSuccessfull = true;
            SetWindowLocationAndSize(); // Fenstergröße aus Datei laden
            this.DataContext = this;
        }

        /// <summary>
        /// Must run before the window loads, since the Loaded handler reads _mail. The lists are
        /// stored by reference, but attachments are appended, so a second call adds to the earlier
        /// ones. A null attachments list throws.
        /// </summary>
        public void SetMail(IMail mail, List<string> reciepents ,List<string> ccs, List<string> bccs, List<string> attachments)
        {
            _mail = mail;
            Recipients = reciepents;
            CCs = ccs;
            BCCs = bccs;
            foreach(var attachment in attachments)
            {
                Attachments.Add(new Attachment(attachment));
            }
        }

        public bool InitSuccessfull { get; private set; }

        private void LimiMailPreview_Loaded(object sender, RoutedEventArgs e)
        {
            ((Viewer)winFormHost.Child).SetMail(_mail);
            InitializeWindow();
        }

        private void Window_Closing(object sender, CancelEventArgs e)
        {
            SaveWindowLocationAndSize(); // Fenstergröße in Datei speichern
        }

        private void InitializeWindow()
        {
            TbxSender.Text = _mail.Sender.Address;
            TbxReciever.Text = String.Join(";", Recipients);
            TbxCC.Text = String.Join(";", CCs);
            TbxBCC.Text = String.Join(";", BCCs);
            TbxSubject.Text = _mail.Subject;
        }
        private void SetWindowLocationAndSize()
        {
            UserPreferences UserPrefs = new UserPreferences(this.GetType().Name);
            UserPrefs.ReadLocationAndSize();
            UserPrefs = EnsureWindowVisible(UserPrefs);
            this.Top = UserPrefs.WinTop;
            this.Left = UserPrefs.WinLeft;
            // A stored size of zero or less keeps the size from XAML.
            this.Width = UserPrefs.WinWidth > 0 ? UserPrefs.WinWidth : this.Width;
            this.Height = UserPrefs.WinHeight > 0 ? UserPrefs.WinHeight : this.Height;
            this.WindowState = UserPrefs.WinState == WindowState.Minimized ? this.WindowState : UserPrefs.WinState; // Do not restore Minimized state, would make not fun to open window
        }
        private void SaveWindowLocationAndSize()
        {
            var UserPrefs = new UserPreferences(this.GetType().Name)
            {
                WinTop = this.Top,
                WinLeft = this.Left,
                WinWidth = this.Width,
                WinHeight = this.Height,
                WinState = this.WindowState
            };
            UserPrefs.SaveLocationAndSize();
        }

        private UserPreferences EnsureWindowVisible(UserPreferences userPrefs)
        {
            UserPreferences UserPref = userPrefs;
            // Only the top-left corner is tested against the virtual screen, with inclusive
            // bounds. For example, with the virtual screen spanning 0 to 1920, a stored left of
            // 2500 moves the window to (5,5). The passed object is changed and returned.
            if (!((SystemParameters.VirtualScreenLeft <= userPrefs.WinLeft &&
                    SystemParameters.VirtualScreenLeft + SystemParameters.VirtualScreenWidth >= userPrefs.WinLeft) &&
                   (SystemParameters.VirtualScreenTop <= userPrefs.WinTop &&
                    SystemParameters.VirtualScreenTop + SystemParameters.VirtualScreenHeight >= userPrefs.WinTop)))
            {
                UserPref.WinTop = 5;
                UserPref.WinLeft = 5;
            }
            return UserPref;
        }

    }
}
