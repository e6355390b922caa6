using braraVio.DMS_DirectScanWPF.Enums;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;

namespace braraVio.DMS_DirectScanWPF.Dialogs
{
    /// <summary>
    ///   Interaktionslogik für SaveImageAsDialog.xaml
    /// </summary>
    public partial class SaveImageAsDialog : Window
    {
        private ViewModel viewModel;

        #region Constructors

        /// <summary>
        /// The result is set to Abbrechen before the XAML loads, so closing the window without OK
        /// reports a cancel.
        /// </summary>
        public SaveImageAsDialog(ViewModel viewModel)
        {
            this.viewModel = viewModel;

            /* Add an event handler for the dialog's Closing Event */
            Closing += ClosingWindow;

            /* Setup an event handler for the Loaded event */
            this.Loaded += SaveImageAsDialog_Loaded;

            //Set DialogResult to default
            this.viewModel.SaveImageAsDialogResult = DialogButtonResultEnum.Abbrechen;

            // Initialize the XAML dialog
            InitializeComponent();
        }

        /// <summary>
        /// The data context is set only after load; bindings to the view model are empty until
        /// then.
        /// </summary>
        private void SaveImageAsDialog_Loaded(object sender, RoutedEventArgs e)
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
            // Persists the application settings before the OK result is reported to the view
            // model.
            Properties.Settings.Default.Save();
            viewModel.SaveImageAsDialogResult = DialogButtonResultEnum.OK;
            Close();
        }

        /// <summary>
        ///   Handle the Cancel button's Click event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void Abbrechen_Click(object sender, RoutedEventArgs e)
        {
            //Cancel button clicked - abort button
            viewModel.SaveImageAsDialogResult = DialogButtonResultEnum.Abbrechen;
            Close();
        }

        private void RefreshScannerSources_Click(object sender, RoutedEventArgs e)
        {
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
            // Blocks typed text containing any character outside 0-9. For example, "12" passes and
            // "1a" is rejected.
            Regex regex = new Regex("[^0-9]+"); // to prevent entering special characters
            e.Handled = regex.IsMatch(e.Text);
        }

        #endregion Methods
    }
}
