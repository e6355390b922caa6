/*
 * Receives property-change notifications from the interaction service and turns them into
 * refreshes of the main window's view model. Each notification carries a comma-separated list of
 * property names. The work runs on a pool task so the callback returns at once. The main view
 * model is read on the UI thread, and each known name then starts its own update task. PoolInfo is
 * handled on the dispatcher by finding the pool info control and running its refresh command.
 */
using System;
using System.Linq;
using System.ServiceModel;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.PortalConnector.Contracts;
using log4net;
using braraVio.PortalConnector.Controls;
using braraVio.PortalConnector.ViewModel;
using System.Windows;

namespace braraVio.PortalConnector
{
	/// <summary>
	/// Reentrant concurrency lets WCF deliver this callback while the client is in the middle of an
	/// outgoing call on the same channel.
	/// </summary>
	[CallbackBehavior(ConcurrencyMode = ConcurrencyMode.Reentrant)]
	internal class InteractionServiceCallback : IInteractionServiceCallback
	{
		private static readonly ILog _logger = typeof(InteractionServiceCallback).Logger();

		public void PropertyChanged(string property)
		{
			// Exceptions in this fire-and-forget task are caught and logged inside
			// QueryProperties, not by the caller.
			Task.Factory.StartNew(() => QueryProperties(property));
		}

		private static void QueryProperties(string property)
		{
			_logger.Debug("Updating properties: {0}", property);
			try
			{
				MainViewModel mainWindowVewModel = null;
				// MainWindow and its DataContext belong to the UI thread, so they are read through
				// a synchronous dispatcher Invoke.
				Application.Current.Dispatcher.Invoke(() => mainWindowVewModel = Application.Current.MainWindow.DataContext as MainViewModel);
				if (mainWindowVewModel == null)
				{
					_logger.Error("FAILED loading the viewModel of the current MainWindow!");
					return;
				}

				try
				{
					// Example: "Properties,,Domains" splits into three items; the empty one is
					// skipped, and UpdateProperties and UpdateDomains are started. A null property
					// throws here and is logged as a warning.
					string[] properties = property.Split(',');
					if (properties.Length == 0)
					{
						return;
					}

					foreach (string prop in properties.Where(p => !string.IsNullOrEmpty(p)))
					{
						switch (prop)
						{
							case "Properties":
								Task.Factory.StartNew(mainWindowVewModel.UpdateProperties, TaskCreationOptions.PreferFairness);
								break;

							case "IsPortalConnected":
								Task.Factory.StartNew(mainWindowVewModel.UpdateIsPortalConnected, TaskCreationOptions.PreferFairness);
								break;

							case "ActiveAdapters":
							// Both names trigger the same refresh, so a list containing both runs
							// UpdateCapabilities twice, while unknown names are ignored.
							case "ChannelsUsed":
								Task.Factory.StartNew(mainWindowVewModel.UpdateCapabilities, TaskCreationOptions.PreferFairness);
								break;

							case "Domains":
								Task.Factory.StartNew(mainWindowVewModel.UpdateDomains, TaskCreationOptions.PreferFairness);
								break;

							case "PoolInfo":
								Task.Factory.StartNew
								(
									() => Application.Current.Dispatcher.BeginInvoke
									(
										new Action(() =>
										{
											var mainWindow = Application.Current.MainWindow;
											mainWindow.Dispatcher.BeginInvoke
											(
												new Action(() =>
												{
													// Nothing happens if the window has no element named
													// PoolInfoControl or its DataContext is not a
													// PoolInfoViewModel.
													if (!(mainWindow.FindName("PoolInfoControl") is PoolInfoControl poolInfoControl))
													{
														return;
													}
													if (poolInfoControl.DataContext is PoolInfoViewModel poolInfoViewModel)
													{
														poolInfoViewModel.Dispatcher.Invoke(() => poolInfoViewModel.RefreshCommand.Execute(null));
													}
												}), System.Windows.Threading.DispatcherPriority.Background);
										}), System.Windows.Threading.DispatcherPriority.Background
									)
								);
								break;
						}
					}
				}
				catch (Exception x) { _logger.Warn(x, "ERROR in property-refresh!"); }
			}
			catch (Exception x) { _logger.Error(x, "FAILED reading properties from the Service!"); }
		}
	}
}
