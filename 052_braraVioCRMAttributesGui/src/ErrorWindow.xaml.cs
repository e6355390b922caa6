/*
 * Displays a modal message dialog in two flavours, an error with a critical icon or an
 * informational note. It is filled either from an exception, giving its message plus a detail text
 * of type, inner exception and stack trace, or from a caption, message and optional detail text
 * supplied by the caller. The static ShowErrorWindow helpers construct it, set the owner and show
 * it modally.
 */
using braraVio.CRM.Attributes.Gui.Resources.Localization;
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Media.Imaging;

namespace braraVio.CRM.Attributes.Gui
{
    /// <summary>
    /// Interaktionslogik für ErrorWindow.xaml
    /// </summary>
    public partial class ErrorWindow : Window
    {
        public enum MessageTypeEnum
        {
            Error,
            Info,
        }
        public ErrorWindow() : this(null) { }

        public ErrorWindow(Exception ex)
        {
            InitializeComponent();
            // With no exception the window keeps its XAML defaults, and no icon, caption or
            // message is set.
            if (ex == null)
                return;
            WindowShowsError();
            txtMessage.Text = ex.Message;
            txtMoreInfo.Text = MoreInfo(ex);
        }

        public ErrorWindow(string caption, string message, string moreInfo, MessageTypeEnum messageType)
        {
            InitializeComponent();
            switch (messageType)
            {
                case MessageTypeEnum.Error:
                    WindowShowsError(); break;
                case MessageTypeEnum.Info:
                    WindowShowsInfo(); break;
                default:
                    break;
            }
            // An empty caption leaves the caption set by WindowShowsError or WindowShowsInfo in
            // place.
            if (!string.IsNullOrEmpty(caption))
                textCaption.Text = caption;
            txtMessage.Text = message;
            // With detail text the expander opens immediately and its header is blanked; without
            // it the expander is hidden entirely.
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

        public static void ShowErrorWindow(Exception ex, Window owner)
        {
            var window = new ErrorWindow(ex);
            // A failing owner assignment is ignored so that the dialog still appears, without an
            // owner; the string overload below assigns Owner without this guard.
            try { window.Owner = owner; } catch { }
            window.ShowDialog();
        }

        public static void ShowErrorWindow(string caption, string message, string moreInfo, Window owner, MessageTypeEnum messageType = MessageTypeEnum.Error)
        {
            var window = new ErrorWindow(caption, message, moreInfo, messageType) { Owner = owner };
            window.ShowDialog();
        }

        private void cmdOk_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private String MoreInfo(Exception ex)
        {
            StringBuilder moreInfo = new StringBuilder();
            // Exception-Typ
            moreInfo.Append(ex.GetType().Name);
            // The exact type is compared, so only COMException itself, not a derived type, gets
            // its HRESULT appended in hex, e.g. -2147467259 becomes 80004005.
            if (ex.GetType().Equals(typeof(COMException)))
                moreInfo.Append(" " + ((COMException)ex).ErrorCode.ToString("X"));
            moreInfo.AppendLine();
            // InnerException
            moreInfo.Append(ex.InnerException);
            moreInfo.AppendLine();
            // Procedure, die die Exception ausgelöst hat
            moreInfo.Append(ex.StackTrace);
            moreInfo.AppendLine();
            return moreInfo.ToString();
        }

        private void WindowShowsError()
        {
            imgLogo.Source = new BitmapImage(new Uri("Resources\\Critical.png", UriKind.Relative));
            textCaption.Text = Strings.Label_FollowingError;
        }

        private void WindowShowsInfo()
        {
            imgLogo.Source = new BitmapImage(new Uri("Resources\\Info.png", UriKind.Relative));
            textCaption.Text = Strings.Label_Note;
        }

    }
}
