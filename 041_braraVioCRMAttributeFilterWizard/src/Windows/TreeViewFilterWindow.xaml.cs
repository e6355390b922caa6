using braraVio.CRM.AttributeFilterWizard.Model;
using braraVio.CRM.AttributeFilterWizard.UI.Resources.Localization;
using braraVio.CRM.AttributeFilterWizard.UI.ViewModels;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace braraVio.CRM.AttributeFilterWizard.UI.Windows
{
	/// <summary>
	/// Interaction logic for TreeViewFilterWindow.xaml
	/// </summary>
	public partial class TreeViewFilterWindow : Window
	{
		#region Fields

		private MainViewModel _mainViewModel = null;

		#endregion Fields

		#region Constructors

		/// <summary>
		/// Konstruktor der Klasse
		/// </summary>
		public TreeViewFilterWindow()
		{
			InitializeComponent();
			// The view model is created by the XAML DataContext, so it is only available after
			// InitializeComponent has run.
			_mainViewModel = this.DataContext as MainViewModel;
		}

		#endregion Constructors

		#region Eventhandler

		/// <summary>
		/// Event wenn auf ein Attribute doppelt geklickt wird
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void tvwAttributesItem_DoubleClick(object sender, MouseButtonEventArgs e)
		{
			try
			{
				TreeViewItem item = sender as TreeViewItem;
				// The double-click bubbles up through every enclosing TreeViewItem; only the
				// selected item passes this check, so ancestor nodes are not added as well.
				if (item != null && item.IsSelected)
				{
					AddTreeViewItemToDataGrid(item.DataContext);
				}
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Error);
			}
		}

        /// <summary>
        /// Fügt das selektierte TreeView-Item in den Filter hinzu
        /// </summary>
        /// <param name="treeViewItem"></param>
        private void AddTreeViewItemToDataGrid(object treeViewItem)
		{
			if (treeViewItem == null)
				return;

			NodeViewModel node = null;

			// This is an exact type match, so objects of types derived from NodeViewModel are
			// ignored.
			if (treeViewItem.GetType() == typeof(NodeViewModel))
				node = treeViewItem as NodeViewModel;
			else
				return;

			_mainViewModel.AddFilterItems(node);
		}

		/// <summary>
		/// Aktualisiert die Anzahl der Filterattribute
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void dgAttributeFilter_PreviewKeyUp(object sender, KeyEventArgs e)
		{
			// This runs on key up, after the grid has already removed the deleted rows, so the
			// count reflects the new list.
			if (e.Key == Key.Delete)
			{
				_mainViewModel.RefreshFilterAttributeCount();
			}
		}

        /// <summary>
        /// Ereignis wenn ein Element aus dem DataGrid entfernt wird
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgAttributeFilter_PreviewDeleteCommandHandler(object sender, ExecutedRoutedEventArgs e)
		{
			// The preview handler runs before the grid executes the delete, so SelectedItems still
			// holds the rows about to be removed. The grid then removes them itself.
			if (e.Command == DataGrid.DeleteCommand)
			{
				foreach (object obj in ((DataGrid)sender).SelectedItems)
				{
					_mainViewModel.UpdateAttributeFilterState((AttributeFilter)obj);
				}
			}
		}

        /// <summary>
        /// Ereignis wenn auf eine Zeile im Datagrid doppelt geklickt wird
        /// entfernt das Element aus dem Filter
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgAttributeFilter_MouseDoubleClick(object sender, MouseButtonEventArgs e)
		{
			DataGrid dGrid = (DataGrid)sender;
			if (dGrid.SelectedItem == null)
			{
				return;
			}

			RemoveFilterItem((AttributeFilter)dGrid.SelectedItem);
		}

		/// <summary>
		/// Ereignis wenn auf eine Entfernen-Button im DataGrid geklickt wird
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnRemoveFilterItem_Click(object sender, RoutedEventArgs e)
		{
			if (((Button)sender).DataContext == null)
				return;

			RemoveFilterItem((AttributeFilter)((Button)sender).DataContext);
		}

		/// <summary>
		/// Entfernt ein Element aus dem Filter
		/// </summary>
		/// <param name="attributeFilter"></param>
		private void RemoveFilterItem(AttributeFilter attributeFilter)
		{
			try
			{
				if (attributeFilter == null)
				{
					return;
				}

				// The state is updated while the entry is still in FilterItems, before removal,
				// count refresh and condition check.
				_mainViewModel.UpdateAttributeFilterState(attributeFilter);

				_mainViewModel.FilterItems.Remove(attributeFilter);
				_mainViewModel.RefreshFilterAttributeCount();
				_mainViewModel.CheckAndCondition();
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, Strings.AppTitle, MessageBoxButton.OK, MessageBoxImage.Error);
			}
		}

		/// <summary>
		/// Leert den kompletten Filter
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void ClearFilter_Click(object sender, RoutedEventArgs e)
		{
			while (_mainViewModel.FilterItems.Count > 0)
			{
				// Each pass removes the last entry through RemoveFilterItem, so every item gets
				// the same state update as a single removal and the remaining indexes stay valid.
				RemoveFilterItem(_mainViewModel.FilterItems[(_mainViewModel.FilterItems.Count - 1)]);
			}
		}

        #endregion Eventhandler
    }
}
