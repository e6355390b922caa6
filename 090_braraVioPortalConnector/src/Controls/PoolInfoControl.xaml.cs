/*
 * Binds itself to a new PoolInfoViewModel before InitializeComponent, so XAML bindings resolve
 * against it. Expanding a tree item whose event source is a ConnectorPoolInfo adds one child
 * TreeViewItem per registered domain, each with that domain as DataContext.
 */
using System.Windows;
using System.Windows.Controls;

using braraVio.PortalConnector.Contracts.Constants;
using braraVio.PortalConnector.Contracts.Model;
using braraVio.PortalConnector.ViewModel;

namespace braraVio.PortalConnector.Controls {
    /// <summary>
    /// Interaction logic for PoolInfoControl.xaml
    /// </summary>
    public partial class PoolInfoControl : UserControl {
        public PoolInfoControl() {
            DataContext = new PoolInfoViewModel();
            InitializeComponent();
        }

        private void TreeViewItem_OnExpanded(object sender, RoutedEventArgs e) {
            // Exact type check: subclasses of ConnectorPoolInfo are ignored.
            if(e.OriginalSource.GetType() == typeof(ConnectorPoolInfo)) {
                foreach(var item in ((ConnectorPoolInfo)e.OriginalSource).RegisteredDomains) {
                    var treeViewItem = new TreeViewItem();
                    treeViewItem.DataContext = item;
                    ((TreeViewItem)sender).Items.Add(treeViewItem);
                }
            }

        }
    }
}
