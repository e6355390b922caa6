/*
 * Code-behind for the main window. It takes MainViewModel from the app container as DataContext
 * and loads it from the service once the window has loaded. A double-click on a data-grid row that
 * holds an instance runs the modify command. Each time the local instances panel becomes visible,
 * the instance list is refreshed on a pool thread. The view model is disposed when the window
 * unloads.
 */
using System;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using Autofac;
using braraVio.Common.Diagnostics;
using braraVio.DataConnect.Data;
using braraVio.PortalConnector.Extensions;
using braraVio.PortalConnector.ViewModel;
using log4net;

namespace braraVio.PortalConnector
{
	/// <summary>
	/// Interaction logic for MainWindow.xaml
	/// </summary>
	public partial class MainWindow
	{
		private static readonly ILog _logger = typeof(MainWindow).Logger();
		public MainViewModel ViewModel { get; private set; }

		public MainWindow()
		{
			InitializeComponent();
			// Container is null until App.OnStartup has built it, so resolving here depends on
			// that order.
			IContainer container = ((IPortalConnectorApp)Application.Current).Container;
			DataContext = ViewModel = container.Resolve<MainViewModel>();
		}

		private void MainWindow_OnUnloaded(object sender, RoutedEventArgs e)
		{
			if (DataContext is IDisposable disposable)
			{
				disposable.Dispose();
			}
		}

		private void InstancesDataGrid_OnMouseDoubleClick(object sender, MouseButtonEventArgs e)
		{
			if (!(sender is DataGrid dataGrid))
			{
				return;
			}
			// Nothing happens when no row is selected or the selected item is not an
			// IOrgDbInstance.
			if (!(dataGrid.SelectedItem is IOrgDbInstance))
			{
				return;
			}
			ViewModel.ModifyEntryCommand.Execute(null);
		}

		private void MainWindow_OnLoaded(object sender, RoutedEventArgs e)
		{
			_logger.Debug("Loading MainWindow");
			ViewModel.InitializeFromService();
		}

		private async void UIElement_OnIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
		{
			if (!(sender is DockPanel dockPanel) || !dockPanel.Name.Equals("LocalInstancesDockPanel", StringComparison.OrdinalIgnoreCase))
			{
				return;
			}

			// The handler acts only when the panel becomes visible, not when it is hidden.
			if (!(e.NewValue is bool isLoaded) || !isLoaded)
			{
				return;
			}

			if (!(dockPanel.DataContext is MainViewModel mainViewModel))
			{
				return;
			}

			// The refresh runs on a pool thread to keep the UI responsive; because the handler is
			// async void, an exception from it reaches no caller.
			await Task.Run(() => { mainViewModel.UpdateOrgDbInstaces(); });
		}
	}
}
