/*
 * Code-behind for the log-only window, which keeps the caret and the view at the end of the log
 * text box as it grows.
 */
using System.Windows.Controls;

namespace braraVio.SqlExport.Gui
{
    /// <summary>
    ///     Interaction logic for OutputWindow.xaml
    /// </summary>
    public partial class OutputWindow
    {
        public OutputWindow()
        {
            InitializeComponent();
        }

        private void LogMessages_TextChanged(object sender, TextChangedEventArgs e)
        {
            LogMessages.Focus();
            LogMessages.CaretIndex = LogMessages.Text.Length;
            LogMessages.ScrollToEnd();
        }
    }
}
