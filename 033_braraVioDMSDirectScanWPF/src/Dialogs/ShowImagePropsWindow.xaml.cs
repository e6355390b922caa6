using ImageComponents.WPF.ImgEdit;
using System.Windows;

namespace braraVio.DMS_DirectScanWPF.Dialogs
{
    /// <summary>
    ///   Interaktionslogik für ShowImagePropsWindow.xaml
    /// </summary>
    public partial class ShowImagePropsWindow : Window
    {
        private ViewModel viewModel;

        #region Constructors

        /// <summary>
        ///   Class constructor.
        /// </summary>
        /// <param name="viewModel"> The view model used as the window's data context. </param>
        public ShowImagePropsWindow(ViewModel viewModel)
        {
            this.viewModel = viewModel;

            /* Add an event handler for the ImagePropsWindow's Closing Event */
            Closing += ShowImagePropsWindow_ClosingWindow;

            /* Setup an event handler for the Loaded event */
            this.Loaded += ShowImagePropsWindow_Loaded;

            // Initialize the XAML ImagePropsWindow
            InitializeComponent();
        }

        private void ShowImagePropsWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // Bindings to the image properties take effect only after this assignment.
            this.DataContext = viewModel;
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
