/*
 * Shows one mail read-only in a window and remembers where that window was placed. The constructor
 * stores the mail, builds the bound Attachments list and restores the saved position and size
 * through UserPreferences. When the HTML viewer finishes loading, its toolbars are disabled and
 * the header boxes and body are filled from the stored mail. Closing the window, including by
 * Escape, writes the current geometry back. UserPreferences reads and writes application settings
 * named "<window class name>_WindowTop", "_WindowLeft", "_WindowWidth", "_WindowHeight" and
 * "_WindowState".
 */
using System;
using System.ComponentModel;
using System.Configuration;
using System.Windows;
using System.Windows.Input;
using log4net;
using System.Collections.ObjectModel;

namespace braraVio.Components.HTMLEMails.GUI
{
    /// <summary>
    /// Interaction logic for AlternativeTemplateViewer.xaml
    /// </summary>
    public partial class AlternativeTemplateViewer : Window
    {
        /// <summary>
        /// Replaced by the mail passed to the constructor; the header fields are filled from it
        /// later, in BodyWpfhtmlViewer_Loaded.
        /// </summary>
        private Mail _mail = new Mail();
        public ObservableCollection<Attachment> Attachments { get; private set; } = new ObservableCollection<Attachment>();

        /// <summary>
        /// InitializeComponent runs first so the named controls exist. Initialize then replaces
        /// Attachments before DataContext is set, so bindings see the filled collection when they
        /// first read it.
        /// </summary>
        public AlternativeTemplateViewer(Mail mail)
        {
            InitializeComponent();
            Initialize(mail);
            DataContext = this;
        }
        private void Window_Closing(object sender, CancelEventArgs e)
        {
            SaveWindowLocationAndSize();
        }
        private void BodyWpfhtmlViewer_Loaded(object sender, RoutedEventArgs e)
        {
            BodyWpfhtmlViewer.Toolbar1.IsEnabled = false;
            BodyWpfhtmlViewer.Toolbar2.IsEnabled = false;
            // Together with the two toolbars above, this leaves the viewer with no editing
            // controls.
            BodyWpfhtmlViewer.ToolbarFooter.IsEnabled = false;
            // Always set edit mode to read only.
            BodyWpfhtmlViewer.EditorMode = SpiceLogic.HtmlEditorControl.Domain.BOs.EditorModes.Readonly;
            this.TbxSender.Text = _mail.Sender;
            // Address lists are shown joined by semicolons: recipients "a@x" and "b@y" give
            // "a@x;b@y", and an empty list gives an empty box.
            this.TbxReciever.Text = string.Join(";", _mail.Recipients);
            this.TbxCC.Text = string.Join(";", _mail.CCs);
            this.TbxBCC.Text = string.Join(";", _mail.BCCs);
            this.TbxSubject.Text = _mail.Subject;
            BodyWpfhtmlViewer.BodyHtml = _mail.BodyHtmlText;
        }

        /// <summary>
        /// Closes the window on Escape
        /// </summary>
        /// <param name="e"></param>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            // The base handler runs first, so an Escape that a child control already marked as
            // handled does not close the window.
            base.OnKeyDown(e);
            if(e.Handled == false)
            {
                if (e.Key == Key.Escape && Keyboard.Modifiers == ModifierKeys.None)
                {
                    // Close raises Window_Closing, so leaving by Escape also saves the window
                    // geometry.
                    Close();
                }
            }
        }

        private void Initialize(Mail mail)
        {
            _mail = mail;
            Attachments = new ObservableCollection<Attachment>();
            foreach (Attachment attachment in mail.Attachments)
            {
                Attachment _attachement = attachment;
                // Internal documents have no file of their own. They are shown under a fixed label
                // with the database icon, and SetInTemplate is used as the path.
                if (attachment.IsInternalDocument)
                {
                    _attachement.FileName = "Anhang aus DB";
                    _attachement.FilePath = attachment.SetInTemplate;
                    _attachement.ImageSource = "Resources/wpf_open_database.png";
                }
                else
                {
                    _attachement.FileName = attachment.FileName;
                    _attachement.FilePath = attachment.FilePath;
                    _attachement.ImageSource = "Resources/wpf_attachment.png";
                }
                Attachments.Add(_attachement);
            }
            // Runs before the window is shown, so it opens directly at the restored position.
            SetWindowLocationAndSize();
        }


        #region WINDOW LOCATION AND SIZE
        private void SetWindowLocationAndSize()
        {
            UserPreferences up = new UserPreferences(this.GetType().Name);
            up.ReadLocationAndSize();
            Top = up.WinTop;
            Left = up.WinLeft;
            // Width and height are only taken when positive, and a stored Minimized state is
            // ignored. If no settings exist, the UserPreferences defaults apply: Top and Left
            // become 0 and the size becomes 100 by 100.
            Width = up.WinWidth > 0 ? up.WinWidth : Width;
            Height = up.WinHeight > 0 ? up.WinHeight : Height;
            WindowState = up.WinState != WindowState.Minimized ? up.WinState : WindowState;
        }
        private void SaveWindowLocationAndSize()
        {
            UserPreferences up = new UserPreferences(this.GetType().Name)
            {
                WinTop = Top,
                WinLeft = Left,
                WinWidth = this.Width,
                WinHeight = this.Height,
                WinState = WindowState
            };
            up.SaveLocationAndSize();
        }

        #endregion WINDOW LOCATION AND SIZE
    }

    /// <summary>
    /// Holds one window's geometry, keyed by the window's class name, and moves it to and from the
    /// application settings.
    /// </summary>
    public class UserPreferences
    {
        private WindowState _winState;

        public string ClassName { get; } = string.Empty;
        public double WinWidth { get; set; } = 100;
        public double WinHeight { get; set; } = 100;

        public UserPreferences(string windowClassName)
        {
            ClassName = windowClassName;
        }

        public Double WinTop { set; get; }
        public Double WinLeft { set; get; }
        public WindowState WinState
        {
            get { return _winState; }
            set { _winState = value; }
        }

        /// <summary>
        /// Reads stored user location and size
        /// </summary>
        public void ReadLocationAndSize()
        {
            // if no user.config present just skip
            // Without this line it does't work. NET BUG!!!
            if (GUI.Properties.Settings.Default.Properties.Count == 0) return;
            GUI.Properties.Settings.Default.SettingReload = GUI.Properties.Settings.Default.SettingReload;
            // Only settings whose names begin with ClassName plus "_" are used. For ClassName
            // "AlternativeTemplateViewer", the setting "AlternativeTemplateViewer_WindowTop" fills
            // WinTop. Settings with other suffixes are skipped.
            foreach (SettingsPropertyValue p in GUI.Properties.Settings.Default.PropertyValues)
            {
                string prefix1 = string.Format("{0}_", ClassName);
                // A name must be longer than the prefix, so Substring cannot go out of range and a
                // setting named only by the prefix is skipped.
                if (p.Name.Length > prefix1.Length)
                {
                    if (p.Name.Substring(0, prefix1.Length) == prefix1)
                    {
                        switch (p.Name.Substring(prefix1.Length))
                        {
                            case "WindowTop":
                                // The cast unboxes, so the setting must be stored as a double or
                                // an InvalidCastException is thrown.
                                WinTop = (double)p.PropertyValue;
                                break;
                            case "WindowLeft":
                                WinLeft = (double)p.PropertyValue;
                                break;
                            case "WindowWidth":
                                WinWidth = (double)p.PropertyValue;
                                break;
                            case "WindowHeight":
                                WinHeight = (double)p.PropertyValue;
                                break;
                            case "WindowState":
                                // The state is stored as text. If the text does not parse,
                                // TryParse leaves _winState at its default value,
                                // WindowState.Normal.
                                Enum.TryParse((string)p.PropertyValue, out _winState);
                                break;
                            default:
                                break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Stores user preferences for window location and size
        /// </summary>
        public void SaveLocationAndSize()
        {
            // Saving is skipped entirely while minimized, so the last non-minimized geometry is
            // kept.
            if (_winState != WindowState.Minimized)
            {
                foreach (SettingsPropertyValue p in GUI.Properties.Settings.Default.PropertyValues)
                {
                    string prefix1 = string.Format("{0}_", ClassName);
                    if (p.Name.Length > prefix1.Length)
                    {
                        if (p.Name.Substring(0, prefix1.Length) == prefix1)
                        {
                            // Values are only written into settings that already exist under
                            // matching names; no new settings are created here.
                            switch (p.Name.Substring(prefix1.Length))
                            {
                                case "WindowTop":
                                    p.PropertyValue = WinTop;
                                    break;
                                case "WindowLeft":
                                    p.PropertyValue = WinLeft;
                                    break;
                                case "WindowWidth":
                                    p.PropertyValue = WinWidth;
                                    break;
                                case "WindowHeight":
                                    p.PropertyValue = WinHeight;
                                    break;
                                case "WindowState":
                                    p.PropertyValue = _winState.ToString();
                                    break;
                                default:
                                    break;
                            }
                        }
                    }
                }
                // A single Save call persists all of the values written above.
                GUI.Properties.Settings.Default.Save();
            }
        }

        /// <summary>
        /// Take care for not huge window on each startup
        /// </summary>
        public void SizeToFit()
        {
            // keep the window inside the screen
            if (WinWidth > SystemParameters.VirtualScreenWidth) WinWidth = SystemParameters.VirtualScreenWidth;
            if (WinHeight > SystemParameters.VirtualScreenHeight) WinHeight = SystemParameters.VirtualScreenHeight;
        }

        /// <summary>
        /// Take care for starting window eniterly visible - no clipping
        /// </summary>
        public void MoveIntoView()
        {
            // A window whose centre lies past the bottom or right edge is moved back so that its
            // far edge meets that edge. For a screen height of 1080, WinHeight 400 and WinTop 900:
            // 900 + 200 = 1100 > 1080, so WinTop becomes 680.
            if (WinTop + (WinHeight / 2) > SystemParameters.VirtualScreenHeight) WinTop = SystemParameters.VirtualScreenHeight - WinHeight;
            if (WinLeft + (WinWidth / 2) > SystemParameters.VirtualScreenWidth) WinLeft = SystemParameters.VirtualScreenWidth - WinWidth;

            // Runs after the edge checks, so a window larger than the screen ends up anchored at 0
            // instead of at a negative position.
            if (WinTop < 0) WinTop = 0;
            if (WinLeft < 0) WinLeft = 0;
        }
    }
}
