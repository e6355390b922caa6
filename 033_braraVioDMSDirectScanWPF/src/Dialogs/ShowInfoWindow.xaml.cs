using System.Windows;

namespace braraVio.DMS_DirectScanWPF.Dialogs
{
    /// <summary>
    ///   Interaktionslogik für ShowInfoWindow.xaml
    /// </summary>
    public partial class ShowInfoWindow : Window
    {
        private ViewModel viewModel;

        #region Constructors

        /// <summary>
        ///   Class constructor.
        /// </summary>
        /// <param name="viewModel"> The view model used as the window's data context. </param>
        public ShowInfoWindow(ViewModel viewModel)
        {
            this.viewModel = viewModel;

            /* Add an event handler for the window's Closing Event */
            Closing += ShowInfoWindow_ClosingWindow;

            /* Setup an event handler for the Loaded event */
            this.Loaded += ShowInfoWindow_Loaded;

            // Initialize the XAML window
            InitializeComponent();
        }

        private void ShowInfoWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // Bindings to the view model take effect from this point.
            this.DataContext = viewModel;
        }

        #endregion Constructors

        #region Methods

        /// <summary>
        ///   Handle the window's Closing event.
        /// </summary>
        /// <param name="sender"> The object where the event handler is attached. </param>
        /// <param name="e"> The event data. </param>
        private void ShowInfoWindow_ClosingWindow(object sender, System.EventArgs e)
        {
        }

        #endregion Methods
    }
}
