using System.Windows.Controls;

namespace braraVio.PortalConnector.Controls {
    /// <summary>
    /// Interaction logic for ServiceControl.xaml
    /// </summary>
    public partial class ServiceControl : UserControl {
        /// <summary>
        /// Only builds the XAML; the buttons get no handlers here.
        /// </summary>
        public ServiceControl() {
            InitializeComponent();
        }
    }
}
