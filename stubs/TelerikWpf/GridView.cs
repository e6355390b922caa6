// Stand-in for Telerik's grid (Telerik.Windows.Controls.GridView): RadGridView as a plain WPF data
// grid with Telerik's names for its columns, rows, cells and events, and its filter descriptors,
// which filter the grid's items.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Threading;
using Telerik.Windows.Data;

namespace Telerik.Windows.Controls
{
    public class RadGridView : DataGrid
    {
        public static readonly DependencyProperty ShowGroupPanelProperty = DependencyProperty.Register("ShowGroupPanel", typeof(bool), typeof(RadGridView), new PropertyMetadata(true));

        public RadGridView()
        {
            FilterDescriptors.CollectionChanged += (sender, e) => Rebind();
            base.SelectionChanged += (sender, e) => SelectionChanged?.Invoke(this, new SelectionChangeEventArgs(e.AddedItems, e.RemovedItems));
            base.ColumnReordered += (sender, e) => ColumnReordered?.Invoke(this, new GridViewColumnEventArgs((GridViewColumn)e.Column));
            Columns.CollectionChanged += (sender, e) =>
            {
                foreach (GridViewColumn column in e.NewItems?.OfType<GridViewColumn>() ?? Enumerable.Empty<GridViewColumn>())
                    DependencyPropertyDescriptor.FromProperty(DataGridColumn.WidthProperty, typeof(DataGridColumn))
                        .AddValueChanged(column, (s, a) => ColumnWidthChanged?.Invoke(this, new ColumnWidthChangedEventArgs(column)));
            };
        }

        public bool ShowGroupPanel
        {
            get => (bool)GetValue(ShowGroupPanelProperty);
            set => SetValue(ShowGroupPanelProperty, value);
        }

        /// <summary>The filters that an item must meet to be shown (all of them).</summary>
        public ObservableCollection<IFilterDescriptor> FilterDescriptors { get; } = new ObservableCollection<IFilterDescriptor>();

        public new event EventHandler<SelectionChangeEventArgs> SelectionChanged;
        public new event EventHandler<GridViewColumnEventArgs> ColumnReordered;
        public event EventHandler<ColumnWidthChangedEventArgs> ColumnWidthChanged;

        /// <summary>Raised when the user groups the rows; the plain grid has no group panel, so it is never raised here.</summary>
        public event EventHandler<GridViewGroupedEventArgs> Grouped;

        /// <summary>Applies the filters to the items anew and redraws them.</summary>
        public void Rebind()
        {
            Items.Filter = FilterDescriptors.Count == 0 ? null : new Predicate<object>(item => FilterDescriptors.All(f => f.SatisfiesFilter(item)));
            Items.Refresh();
        }

        /// <summary>Scrolls to the item and hands its row to the callback once it is shown.</summary>
        public void ScrollIntoViewAsync(object dataItem, Action<FrameworkElement> scrollFinishedCallback)
        {
            ScrollIntoView(dataItem);
            Dispatcher.BeginInvoke(DispatcherPriority.Loaded, new Action(() =>
            {
                if (ItemContainerGenerator.ContainerFromItem(dataItem) is FrameworkElement row) scrollFinishedCallback(row);
            }));
        }

        protected override DependencyObject GetContainerForItemOverride() => new GridViewRow();
    }

    public class GridViewColumn : DataGridTextColumn
    {
        public string UniqueName { get; set; }

        public bool IsVisible
        {
            get => Visibility == Visibility.Visible;
            set => Visibility = value ? Visibility.Visible : Visibility.Collapsed;
        }
    }

    public class GridViewDataColumn : GridViewColumn
    {
        public Binding DataMemberBinding
        {
            get => (Binding)Binding;
            set => Binding = value;
        }
    }

    public class SelectionChangeEventArgs : EventArgs
    {
        public SelectionChangeEventArgs(IList addedItems, IList removedItems) { AddedItems = addedItems; RemovedItems = removedItems; }
        public IList AddedItems { get; }
        public IList RemovedItems { get; }
    }

    public class GridViewColumnEventArgs : EventArgs
    {
        public GridViewColumnEventArgs(GridViewColumn column) { Column = column; }
        public GridViewColumn Column { get; }
    }

    public class ColumnWidthChangedEventArgs : EventArgs
    {
        public ColumnWidthChangedEventArgs(GridViewColumn column) { Column = column; }
        public GridViewColumn Column { get; }
    }

    public class GridViewGroupedEventArgs : EventArgs
    {
    }

    public class GridViewRow : DataGridRow
    {
        /// <summary>Whether the row's item is the grid's current item.</summary>
        public bool IsCurrent
        {
            get => ParentOfTypeExtensions.ParentOfType<DataGrid>(this)?.CurrentItem == Item;
            set { var grid = ParentOfTypeExtensions.ParentOfType<DataGrid>(this); if (value && grid != null) grid.CurrentItem = Item; }
        }
    }

    public static class ParentOfTypeExtensions
    {
        /// <summary>The nearest element of the type above this one in the visual tree, or null.</summary>
        public static T ParentOfType<T>(this DependencyObject element) where T : DependencyObject
        {
            for (var parent = element == null ? null : System.Windows.Media.VisualTreeHelper.GetParent(element); parent != null; parent = System.Windows.Media.VisualTreeHelper.GetParent(parent))
                if (parent is T found) return found;
            return null;
        }
    }
}

namespace Telerik.Windows.Controls.GridView
{
    public class GridViewCell : DataGridCell
    {
    }
}
