using System.Windows;

namespace braraVio.DMS_DirectScanWPF.Dialogs
{
    /// <summary>
    ///   Interaktionslogik für ShowOCRResultsWindow.xaml
    /// </summary>
    public partial class ShowOCRResultsWindow : Window
    {
        private ViewModel viewModel;

        #region Constructors

        /// <summary>
        ///   Class constructor.
        /// </summary>
        /// <param name="viewModel"> The view model used as the window's data context. </param>
        public ShowOCRResultsWindow(ViewModel viewModel)
        {
            this.viewModel = viewModel;

            /* Add an event handler for the window's Closing Event */
            Closing += ShowImagePropsWindow_ClosingWindow;

            /* Setup an event handler for the Loaded event */
            this.Loaded += ShowImagePropsWindow_Loaded;

            // Initialize the XAML window
            InitializeComponent();
        }

        private void ShowImagePropsWindow_Loaded(object sender, RoutedEventArgs e)
        {
            this.DataContext = viewModel;
            // This assigns the text directly instead of through a binding, so the block shows the
            // value as it was when the window loaded.
            OCRResultTxtBlock.Text = viewModel.OCRResultText;
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        ///   Handle the window's Closing event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void ShowImagePropsWindow_ClosingWindow(object sender, System.EventArgs e)
        {
        }

        #endregion Methods
    }
}
