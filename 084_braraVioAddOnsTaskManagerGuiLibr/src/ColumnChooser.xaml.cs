/*
 * Shows the columns of a RadGridView, except three excluded by unique name, as a bindable list
 * that serves as its DataContext. The control hides itself after setup and again when OK is
 * clicked.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace braraVio.AddOns.TaskManager.Gui.Library
{
    // Type of our entity collection
    using ColumnCollection = BindingList<Telerik.Windows.Controls.GridViewColumn>;

    /// <summary>
    /// Interaction logic for ColumnChooser.xaml
    /// </summary>
    public partial class ColumnChooser : UserControl
    {
        /// <summary>
        /// The list holds the grid's own column objects, not copies.
        /// </summary>
        private readonly ColumnCollection _columns = new ColumnCollection();

        public ColumnChooser()
        {
            InitializeComponent();
            ClassInitialized = false;
        }

        public bool ClassInitialized { get; set; }

        public void Initialize(RadGridView grid)
        {
            foreach (Telerik.Windows.Controls.GridViewColumn viewColumn in grid.Columns)
            {
                // Nicht bei allen Tasks verfügbar!

                if ((viewColumn.UniqueName != "Subject")
                    && (viewColumn.UniqueName != "SubjectCompact")
                    && (viewColumn.UniqueName != "IsNew"))
                {
                    _columns.Add(viewColumn);
                }
            }

            DataContext = _columns;

            // ClassInitialized lets callers tell whether Initialize has already run.
            ClassInitialized = true;
            Visibility = Visibility.Hidden;
        }


        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            Visibility = Visibility.Hidden;
        }
    }
}
