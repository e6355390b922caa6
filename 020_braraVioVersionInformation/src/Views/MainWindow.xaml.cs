/*
 * Code-behind for the main window. When the data grid auto-generates columns, each header is
 * replaced by the ColumnNameAttribute name, and properties without that attribute keep their
 * property names.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

using braraVio.Version.Information.Models;

namespace braraVio.Version.Information.Views;

public partial class MainWindow
{
    public MainWindow()
    {
        InitializeComponent();
    }

    private void DataGrid_OnAutoGeneratingColumn(object sender, DataGridAutoGeneratingColumnEventArgs e)
    {
        if (e.PropertyDescriptor is PropertyDescriptor descriptor && descriptor.Attributes[typeof(ColumnNameAttribute)] is ColumnNameAttribute attribute)
        {
            e.Column.Header = attribute.Name;
        }
    }
}
