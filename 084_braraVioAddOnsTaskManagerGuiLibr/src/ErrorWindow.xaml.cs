/*
 * Shows a modal window with an exception's message and a details block built from its type name,
 * inner exception and stack trace. ShowErrorWindow runs the dialog on the application's
 * dispatcher, so code on other threads can also call it.
 */
using System;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    /// <summary>
    /// Windwos to show exceptions.
    /// </summary>
    public partial class ErrorWindow : Window
    {
        private static readonly log4net.ILog Logger = log4net.LogManager.GetLogger(typeof(ErrorWindow));

        /// <summary>
        /// Passing null leaves both text boxes with the text defined in XAML.
        /// </summary>
        public ErrorWindow() : this(null) { }

        public ErrorWindow(Exception ex)
        {
            if (Logger.IsInfoEnabled)
            {
                Logger.Info("Show ErrorWindow for Exception", ex);
            }

            InitializeComponent();

            // A null exception shows an empty window. The log line above still runs.
            if (ex == null) return;

            txtMessage.Text = ex.Message;
            txtMoreInfo.Text = MoreInfo(ex);
        }
        
        public static void ShowErrorWindow(Exception ex)
        {
            // Dispatcher.Invoke is synchronous, so the caller waits until the dialog is closed.
            Application.Current.Dispatcher.Invoke(
                new Action(() => { new ErrorWindow(ex).ShowDialog(); }));
        }

        private void cmdOk_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private string MoreInfo(Exception ex)
        {
            StringBuilder info = new StringBuilder();
            info.Append(ex.GetType().Name);
            info.AppendLine();
            // Appending a null inner exception adds nothing, so that line stays blank.
            info.Append(ex.InnerException);
            info.AppendLine();
            info.Append(ex.StackTrace);
            info.AppendLine();
            return info.ToString();
        }
    }
}
