/*
 * Ribbon main window that builds its XAML layout, then binds to a ViewModel that receives the
 * window.
 */
using System.Windows;
using System.Windows.Controls.Ribbon;

namespace braraVio.DMS_DirectScanWPF
{
    public partial class MainWindow : RibbonWindow
    {
        public MainWindow()
        {
            InitializeComponent();
            // Runs after InitializeComponent, so the window passed in already holds its XAML
            // elements.
            DataContext = new ViewModel(this);
        }
    }
}
