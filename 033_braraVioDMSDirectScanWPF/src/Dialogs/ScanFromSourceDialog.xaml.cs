using braraVio.DMS_DirectScanWPF.Enums;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Dialogs
{
    /// <summary>
    ///   Interaktionslogik für ScanFromSourceDialog.xaml
    /// </summary>
    public partial class ScanFromSourceDialog : Window
    {
        private ViewModel viewModel;

        #region Constructors

        /// <summary>
        /// Defaults the result to Abbrechen before InitializeComponent, so only a successful OK
        /// changes it.
        /// </summary>
        public ScanFromSourceDialog(ViewModel viewModel)
        {
            this.viewModel = viewModel;

            /* Add an event handler for the dialog's Closing Event */
            Closing += ClosingWindow;

            /* Setup an event handler for the Loaded event */
            this.Loaded += ScanFromSourceDialog_Loaded;

            //Set DialogResult to default
            this.viewModel.ScanFromSourceDialogResult = DialogButtonResultEnum.Abbrechen;

            // Initialize the XAML dialog
            InitializeComponent();
        }

        /// <summary>
        /// Bindings to the view model resolve only after this load-time assignment.
        /// </summary>
        private void ScanFromSourceDialog_Loaded(object sender, RoutedEventArgs e)
        {
            this.DataContext = viewModel;
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        ///   Handle the dialog's Closing event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void ClosingWindow(object sender, System.EventArgs e)
        {
        }

        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
        }

        /// <summary>
        ///   Handle the Ok button's Click event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void Ok_Click(object sender, RoutedEventArgs e)
        {
            // OK requires a selected scanner source. Without one, the dialog stays open and shows
            // an error instead of closing.
            if (ScSrcCmbBox.SelectedItem != null)
            {
                Properties.Settings.Default.Save();
                viewModel.ScanFromSourceDialogResult = DialogButtonResultEnum.OK;
                Close();
            }
            else
            {
                MessageBox.Show("Bitte wählen Sie eine Scanner Quelle aus.", "Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        /// <summary>
        ///   Handle the Cancel button's Click event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void Abbrechen_Click(object sender, RoutedEventArgs e)
        {
            //Cancel button clicked - abort button
            viewModel.ScanFromSourceDialogResult = DialogButtonResultEnum.Abbrechen;
            Close();
        }

        private void RefreshScannerSources_Click(object sender, RoutedEventArgs e)
        {
            // Asks the view model to re-query the available scanner sources.
            viewModel.GetCurrentScannerSources();
        }

        /// <summary>
        ///   Handle the PreviewTextInput event of a numeric textbox.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        /// <remarks>
        ///   This method is used to accept only number in the textbox.
        /// </remarks>
        private void NumberValidationTextBox(object sender, TextCompositionEventArgs e)
        {
            // Any non-digit in the typed text cancels the input. For example, "3" passes and "x"
            // does not.
            Regex regex = new Regex("[^0-9]+"); // to prevent entering special characters
            e.Handled = regex.IsMatch(e.Text);
        }

        #endregion Methods
    }
}
