/*
 * Fetches pool information from the current connector on a background task and exposes it to
 * bindings as a one-item list. RefreshCommand runs the refresh, and its CanExecute predicate reads
 * _isRefreshing, which stays set for the whole refresh. The connector comes from the MainViewModel
 * found through the main window's DataContext, and a timeout is reported through that view model's
 * Messages on its dispatcher.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Windows.ComponentModel;
using braraVio.Common.Windows.Input;
using braraVio.PortalConnector.Contracts;
using braraVio.PortalConnector.Contracts.Model;
using braraVio.PortalConnector.Properties;
using braraVio.Common.ServiceModel;

namespace braraVio.PortalConnector.ViewModel
{
    public class PoolInfoViewModel : ViewModelBase
    {
        private static readonly ILog _logger = typeof(PoolInfoViewModel).Logger();

        private bool _isRefreshing = false;
        private IList<object> _poolInfoDataSource;

        public IList<object> PoolInfoDataSource
        {
            get => _poolInfoDataSource;
            set
            {
                _poolInfoDataSource = value;
                OnPropertyChanged(nameof(PoolInfoDataSource));
            }
        }

        /// <summary>
        /// Resolved again on every access rather than stored, and yields null when the main
        /// window's DataContext is not a MainViewModel.
        /// </summary>
        private MainViewModel MainViewModel =>
            Application.Current.MainWindow.DataContext as MainViewModel;

        public ICommand RefreshCommand { get; private set; }

        public PoolInfoViewModel()
        {
            RefreshCommand = new RelayCommand(ExecuteRefreshCommand,
                (o) => !_isRefreshing);
        }

        private async void ExecuteRefreshCommand(object o)
        {
            _isRefreshing = true;

            try
            {
                var connector = MainViewModel.CurrentConnector;

                var result = await Task.Factory.StartNew(
                        connector.GetPoolInfo);

                // A null or empty result leaves the previous data source in place. Otherwise the
                // result goes through MessageBodyBase<ConnectorPoolInfo>.CreateFrom and the single
                // object is wrapped in a new list, so the setter raises PropertyChanged.
                if (!string.IsNullOrEmpty(result))
                {
                    PoolInfoDataSource =
                        new List<object>()
                            {MessageBodyBase<ConnectorPoolInfo>
                                .CreateFrom(result)};
                }
            }
            catch (EndpointNotFoundException)
            {
            }
            catch (CommunicationException)
            {
            }
            catch (TimeoutException)
            {
                MainViewModel.Dispatcher.Invoke(Message_Timeout_Retry);
            }
            finally
            {
                // Cleared in finally so that the command becomes available again whatever the
                // outcome.
                _isRefreshing = false;
            }
        }

        private string Message_Timeout_Retry()
        {
            return MainViewModel.Messages =
                Resources.Error_TimeoutRetry;
        }
    }
}
