using braraVio.CRM.Protocol.Resources.Localization;
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Media.Imaging;

namespace braraVio.CRM.Protocol
{
    /// <summary>
    /// The <see cref = "ErrorWindow"/> displays exception details to the user. 
    /// The window has a <see cref = "ErrorWindow.ErrorWindow()"/> contructor that takes an exception. It can be 
    /// used whenever an exception is thrown and caught.
    /// </summary>
    public partial class ErrorWindow : Window
    {
        /// <summary>
        /// This selects the icon and the default caption.
        /// </summary>
        public enum MessageTypeEnum
        {
            Error,
            Info
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ErrorWindow"/> class.
        /// </summary>
        public ErrorWindow() : this(null)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ErrorWindow"/> class.
        /// </summary>
        /// <param name="ex">The exception. May be null. If the exception is null, the window validates no message.
        /// The window can be used to display messages.</param>
        public ErrorWindow(Exception ex)
        {
            // A null exception leaves the XAML defaults: no icon, the unknown-error caption and an
            // empty message.
            InitializeComponent();
            if (ex == null) return;

            // The inner exception and stack trace go into the collapsed More info section.
            WindowShowsError();
            txtMessage.Text = ex.Message;
            txtMoreInfo.Text = MoreInfo(ex);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ErrorWindow"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="moreInfo">The more information.</param>
        /// <param name="messageType">Type of the message.</param>
        public ErrorWindow(string caption, string message, string moreInfo, MessageTypeEnum messageType)
        {
            InitializeComponent();
            // The icon and default caption are set first, so a non-empty caption argument can
            // replace that default.
            if (messageType == MessageTypeEnum.Error) WindowShowsError();
            else if (messageType == MessageTypeEnum.Info) WindowShowsInfo();

            if (!string.IsNullOrEmpty(caption)) textCaption.Text = caption;

            txtMessage.Text = message;

            // With details, the section opens expanded and its header is cleared. Without them, it
            // is hidden.
            if (!string.IsNullOrEmpty(moreInfo))
            {
                txtMoreInfo.Text = moreInfo;
                expMoreInfo.IsExpanded = true;
                expMoreInfo.Header = string.Empty;
            }
            else
            {
                expMoreInfo.Visibility = Visibility.Collapsed;
            }
        }

        #region Methods

        /// <summary>
        /// Shows a <see cref="ErrorWindow"/> as a modal dialog to display details about the given exception to the user.
        /// </summary>
        /// <param name="ex">The exception, must not be null.</param>
        /// <param name="owner">The owner, may be null.</param>
        public static void ShowErrorWindow(Exception ex, Window owner)
        {
            // Assigning Owner can throw, for example for an owner on another thread, and the
            // dialog is then shown without an owner. ShowDialog blocks the calling thread until
            // the window closes.
            var window = new ErrorWindow(ex);
            try
            {
                window.Owner = owner;
            }
            catch { }
            window.ShowDialog();

        }

        public static void ShowErrorWindow(string caption, string message, string moreInfo, Window owner, MessageTypeEnum messageType = MessageTypeEnum.Error)
        {
            var window = new ErrorWindow(caption, message, moreInfo, messageType);
            window.Owner = owner;
            window.ShowDialog();
        }

        /// <summary>
        /// Handles the Click event of the cmdOk control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.RoutedEventArgs" /> instance containing the event data.</param>
        private void cmdOk_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }


        /// <summary>
        /// Returns details about the exception as a string. 
        /// </summary>
        /// <param name="ex">The Exception to convert to string</param>
        private string MoreInfo(Exception ex)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(ex.GetType().Name);
            // This is an exact type match, so types derived from COMException get no code. The
            // HRESULT is written in hex, e.g. "COMException 80004002".
            if (ex.GetType().Equals(typeof(COMException)))
            {
                sb.Append(" " + ((COMException)ex).ErrorCode.ToString("X"));
            }
            sb.AppendLine();
            // A null inner exception appends nothing and leaves an empty line.
            sb.Append(ex.InnerException);
            sb.AppendLine();
            sb.Append(ex.StackTrace);
            sb.AppendLine();
            return sb.ToString();
        }

        /// <summary>
        /// Show a critical message and changes the footer for a critical message
        /// </summary>
        private void WindowShowsError()
        {
            imgLogo.Source = new BitmapImage(new Uri(@"Resources\Critical.png", UriKind.Relative));
            textCaption.Text = Strings.Label_FollowingError;
        }

        /// <summary>
        /// Show a info message and changes the footer for a info message
        /// </summary>
        private void WindowShowsInfo()
        {
            imgLogo.Source = new BitmapImage(new Uri(@"Resources\Info.png", UriKind.Relative));
            textCaption.Text = Strings.Label_Note;
        }

        #endregion Methods

    }
}
