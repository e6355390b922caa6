/*
 * Shows a modal message window in two modes. The first is an error built from an exception,
 * showing its message and an expandable block of details. The second is a warning or info message
 * with a matching icon, where the details section is collapsed. The static helpers create the
 * window and show it as a dialog, and the OK button or the Escape key closes it. The parameterless
 * constructor passes null, which leaves every text as the layout defines it.
 */
using System;
using System.Text;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media.Imaging;

namespace braraVio.Components.HTMLEMails.GUI
{
    /// <summary>
    /// Interaction logic for MessageWindow.xaml
    /// </summary>
    public partial class MessageWindow : Window
    {
        /// <summary>
        /// Chooses which icon the warning/info constructor loads.
        /// </summary>
        public enum MessageType
        {
            Warning,
            Info

        }
        /// <summary>
        /// Joins the exception's type name, its inner exception as text and its stack trace, one
        /// per line; a null inner exception or stack trace adds nothing but its line break.
        /// </summary>
        string MoreInfo(Exception ex)
        {
            var exMessage = new StringBuilder();
            exMessage.Append(ex.GetType().Name);
            exMessage.AppendLine();
            exMessage.Append(ex.InnerException);
            exMessage.AppendLine();
            exMessage.Append(ex.StackTrace);
            exMessage.AppendLine();

            return exMessage.ToString();
        }

        public MessageWindow() : this(null) { }

        /// <summary>
        /// Constructor von MessageWindow für eine Exceptionmeldung
        /// </summary>
        /// <param name="ex">Exception</param>
        public MessageWindow(System.Exception ex)
        {
            this.InitializeComponent();

            // Without an exception the window keeps only what InitializeComponent set up, and the
            // details section stays visible.
            if (ex == null)
                return;

            this.txtMessage.Text = "Es ist ein Fehler aufgetreten.";
            this.txtMessageText.Text = ex.Message;
            this.txtMoreInfo.Text = MoreInfo(ex);
        }

        /// <summary>
        /// Constructor von MessageWindow für Warning und Info
        /// </summary>
        /// <param name="message">MessageTitel</param>
        /// <param name="messageText">MessageText</param>
        /// <param name="type">MessageType, Icon.</param>
        public MessageWindow(string message, string messageText, MessageType type)
        {
            this.InitializeComponent();
            // Details only apply to exceptions, so they are hidden here.
            this.expMoreInfo.Visibility = Visibility.Collapsed;
            this.txtMessageText.Text = messageText;
            this.txtMessage.Text = message;
            // Any MessageType outside these cases leaves the icon unset.
            switch (type)
            {
                case MessageType.Warning:

                    this.imgIcon.Source = new BitmapImage(new Uri("Resources/MessageWindow/gelb32/Warnung 2.png", UriKind.Relative));
                    break;
                case MessageType.Info:
                    this.imgIcon.Source = new BitmapImage(new Uri("Resources/MessageWindow/gelb32/Info.png", UriKind.Relative));
                    break;
            }
        }

        /// <summary>
        /// Zeigt ein MessageWindow mit einer Exception als Dialog an.
        /// </summary>
        /// <param name="ex">Exception</param>
        public static void ShowErrorWindow(Exception ex)
        {
            // ShowDialog blocks the caller until the window is closed by OK or Escape.
            new MessageWindow(ex).ShowDialog();
        }

        /// <summary>
        /// Statische Funktion um eine Warnung im MessageWindow als Dialog anzuzeigen.
        /// </summary>
        /// <param name="message">MessageTitel</param>
        /// <param name="messageText">MessageText</param>
        public static void ShowWarningWindow(string message, string messageText)
        {
            new MessageWindow(message, messageText, MessageType.Warning).ShowDialog();
        }

        private void CmdOk_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            // Escape closes the window just as the OK button does.
            if (e.Key == Key.Escape)
            {
                this.Close();
            }
        }
    }
}
