/*
 * An attached property whose change callback scrolls a DataGrid to its current SelectedItem. The
 * attached value only acts as a trigger, so setting the same value again does nothing, and targets
 * that are not DataGrids are ignored.
 */
using System.Windows;
using System.Windows.Controls;

namespace braraVio.Shared.Windows.ComponentModel
{
	/// <summary>
	/// Controls selecting item
	/// </summary>
	public class SelectingItemAttachedProperty
	{
		#region Public Fields

		public static readonly DependencyProperty SelectingItemProperty = DependencyProperty.RegisterAttached("SelectingItem",
																typeof(object),
																typeof(SelectingItemAttachedProperty),
																new PropertyMetadata(null, (sender, args) =>
																{
																	if (!(sender is DataGrid dataGrid) || dataGrid.SelectedItem == null) return;
																	// Deferred through the dispatcher and preceded by
																	// UpdateLayout so that rows exist before scrolling;
																	// a null SelectedItem has already returned above.
																	dataGrid.Dispatcher.InvokeAsync(() =>
																		{
																			dataGrid.UpdateLayout();
																			dataGrid.ScrollIntoView(dataGrid.SelectedItem, null);
																		});
																}));

		#endregion Public Fields

		#region Public Methods

		public static object GetSelectingItem(DependencyObject target)
		{
			return target.GetValue(SelectingItemProperty);
		}

		public static void SetSelectingItem(DependencyObject target, object value)
		{
			target.SetValue(SelectingItemProperty, value);
		}

		#endregion Public Methods
	}
}
