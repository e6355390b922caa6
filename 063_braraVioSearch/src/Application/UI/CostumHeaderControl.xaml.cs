/*
 * Header control whose DisplayName is fixed at construction and is assigned before
 * InitializeComponent builds the XAML content.
 */
using System.Windows;
using System.Windows.Controls;
using IColumnModel = braraVio.Search.Application.Model.IColumnModel;


namespace braraVio.Search.Application.UI
{
    public partial class CostumHeaderControl : UserControl
    {
        public CostumHeaderControl(string displayName)
        {
            DisplayName = displayName;
            InitializeComponent();
        }

        public string DisplayName { get; private set; }
    }
}
