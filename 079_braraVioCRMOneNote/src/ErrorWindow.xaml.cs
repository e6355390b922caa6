/*
 * Shows a modal WPF dialog for either an error or an informational message. The constructors
 * choose the icon and caption, then fill in the message and the optional detail text. The static
 * ShowErrorWindow helpers build the window, set its owner and block on ShowDialog until the OK
 * button closes it. For exceptions, MoreInfo builds the detail text from the type name, the COM
 * error code, the inner exception and the stack trace.
 */
using braraVio.CRM.OneNote.Resources.Localization;
using System;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;

namespace braraVio.CRM.OneNote
{
    /// <summary>
    /// Interaction logic for ErrorWindow.xaml
    /// </summary>
    public partial class ErrorWindow : Window
    {
        /// <summary>
        /// Passing null skips all error setup, so the controls keep whatever the XAML gives them.
        /// </summary>
        public ErrorWindow() : this(null)
        {

        }

        public ErrorWindow(Exception ex)
        {
            InitializeComponent();

            if (ex != null)
            {
                // Sets the error icon and caption before the text is filled in; the expander stays
                // visible so the MoreInfo detail can be opened.
                WindowShowsError();
                txtMessage.Text = ex.Message;
                txtMoreInfo.Text = MoreInfo(ex);
            }
        }

        public ErrorWindow(string caption, string message, string moreInfo, MessageTypeEnum messageType)
        {
            InitializeComponent();

            // Any other message type leaves the icon and caption as loaded, unless a caption is
            // passed below.
            if (messageType == MessageTypeEnum.Error)
                WindowShowsError();
            else if (messageType == MessageTypeEnum.Info)
                WindowShowsInfo();

            //We have to check caption here, because we have already changed it in method WindowShowsError().
            if (!string.IsNullOrEmpty(caption))
                textCaption.Text = caption;

            txtMessage.Text = message;
            // With detail text, the expander starts open with an empty header; without it, the
            // expander is Hidden, not Collapsed, so it still takes its layout space.
            if (!string.IsNullOrEmpty(moreInfo))
            {
                txtMoreInfo.Text = moreInfo;
                expMoreInfo.IsExpanded = true;
                expMoreInfo.Header = string.Empty;
            }
            else
            {
                expMoreInfo.Visibility = Visibility.Hidden;
            }
        }

        public static void ShowErrorWindow(Exception ex, Window owner)
        {
            ErrorWindow frmError = new ErrorWindow(ex);
            // Setting Owner can throw, for example when the owner window has not been shown yet;
            // the failure is ignored so the dialog still opens without an owner.
            try
            {
                frmError.Owner = owner;
            }
            catch
            {
                // do nothing
            }
            frmError.ShowDialog(); //modal display

        }

        public static void ShowErrorWindow(string caption, string message, string moreInfo, Window owner, MessageTypeEnum messageType = MessageTypeEnum.Error)
        {
            ErrorWindow frmError = new ErrorWindow(caption, message, moreInfo, messageType);
            // Unlike the exception overload, an exception thrown while setting Owner here
            // propagates to the caller.
            frmError.Owner = owner;
            frmError.ShowDialog(); //modal display

        }


        private void cmdOk_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private string MoreInfo(Exception ex)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(ex.GetType().Name);

            // Matches the exact type only, so subclasses of COMException get no code; the code is
            // printed in hexadecimal, e.g. ErrorCode -1 gives "FFFFFFFF".
            if (ex.GetType().Equals(typeof(System.Runtime.InteropServices.COMException)))
            {
                sb.Append(" " + ((System.Runtime.InteropServices.COMException)ex).ErrorCode.ToString("X"));
            }
            sb.AppendLine();
            // Append(object) writes the inner exception's ToString, or nothing when it is null,
            // which leaves an empty line.
            sb.Append(ex.InnerException);
            sb.AppendLine();
            sb.Append(ex.StackTrace);
            sb.AppendLine();
            return sb.ToString();
        }

        private void WindowShowsError()
        {
            imgLogo.Source = new BitmapImage(new Uri(@"Resources\Critical.png", UriKind.Relative));
            textCaption.Text = Strings.Label_FollowingError;
        }

        private void WindowShowsInfo()
        {
            imgLogo.Source = new BitmapImage(new Uri(@"Resources\Info.png", UriKind.Relative));
            textCaption.Text = Strings.Label_Note;
        }

        public enum MessageTypeEnum
        {
            Error,
            Info
        }
    }
}
