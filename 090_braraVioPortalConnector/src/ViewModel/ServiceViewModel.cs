/*
 * Controls the local PortalConnectorService Windows service for a WPF view through stop, start and
 * restart commands, which are enabled according to the Status read from the service control
 * manager. Each command posts a progress text to the MainViewModel's Messages and runs the
 * blocking ServiceController calls inside Task.Run. It then posts a result text, or a failure text
 * if an exception occurs. ShowProgress is a dependency property, so each worker task sets it
 * through the dispatcher, and each finally block clears it after the await. The constructor needs
 * the MainViewModel, because every command writes its messages there.
 */
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Windows.ComponentModel;
using braraVio.PortalConnector.Properties;
using braraVio.Common.Windows.Input;
using System;
using System.ServiceProcess;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.PortalConnector.ViewModel
{
    /// <summary>
    /// The Service ViewModel
    /// </summary>
    /// <remarks>
    /// This class is for exposing properties to the XAML Bindings
    /// regarding the operation system service 
    /// </remarks>
    public class ServiceViewModel : ViewModelBase, IDisposable
    {
        private static readonly ILog _logger = typeof(ServiceViewModel).Logger();

        private bool _isDisposed;
        /// <summary>
        /// Supplies Messages and its Dispatcher, and all status and failure text goes through it.
        /// </summary>
        private readonly MainViewModel _viewModel;

        #region Bindings
        /// <summary>
        /// Registered as a dependency property, so ShowProgress can only be read or written on the
        /// thread that owns this object, which is why the worker tasks go through Dispatcher to set
        /// it.
        /// </summary>
        public static readonly DependencyProperty ShowProgressProperty =
            DependencyProperty.Register("ShowProgress", typeof(bool),
                typeof(ServiceViewModel));

        public bool ShowProgress
        {
            get { return (bool)GetValue(ShowProgressProperty); }
            set { SetValue(ShowProgressProperty, value); }
        }
        #endregion

        /// <summary>
        /// Public, static and writable: every Status read and every command uses its current value,
        /// always together with Environment.MachineName.
        /// </summary>
        public static string ServiceName = "PortalConnectorService";

        /// <summary>
        /// Queries the service control manager on each read with a new ServiceController. Any
        /// exception, for example when the service is not installed, is reported as Stopped, which
        /// enables Start and disables Stop and Restart.
        /// </summary>
        public ServiceControllerStatus Status
        {
            get
            {
                try
                {
                    ServiceController sc =
                        new ServiceController(ServiceName, Environment.MachineName);
                    return sc.Status;
                }
                catch (Exception)
                {
                    return ServiceControllerStatus.Stopped;
                }
            }
        }

        public ICommand RestartServiceCommand { get; private set; }
        public ICommand StartServiceCommand { get; private set; }
        public ICommand StopServiceCommand { get; private set; }


        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Only records disposal: repeated calls return at the check, and nothing else is released.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;

            _isDisposed = true;
        }

        public ServiceViewModel(MainViewModel viewModel)
        {
            _viewModel = viewModel;

            // Each CanExecute predicate reads Status afresh, so whether a command is enabled
            // reflects the service state at the moment the predicate is evaluated.
            RestartServiceCommand = new RelayCommand(ExecuteRestartServiceCommand,
                (o) => Status == ServiceControllerStatus.Running);
            StartServiceCommand = new RelayCommand(ExecuteStartServiceCommand,
                (o) => Status != ServiceControllerStatus.Running);
            StopServiceCommand = new RelayCommand(ExecuteStopServiceCommand,
                (o) => Status == ServiceControllerStatus.Running);
        }


        private async void ExecuteStopServiceCommand(object o)
        {
            _logger.Info($"Stopping the Service '{ServiceName}' " +
                         $"on machine '{Environment.MachineName}'");

            try
            {
                // Invoked synchronously at DataBind priority, so the stopping text is set before
                // the worker task begins.
                _viewModel.Dispatcher.Invoke(() =>
                    _viewModel.Messages = Resources.Message_StoppingService,
                    System.Windows.Threading.DispatcherPriority.DataBind
                );

                await Task.Run(() =>
                {
                    Dispatcher.Invoke(() => ShowProgress = true);

                    ServiceController sc =
                        new ServiceController(ServiceName, Environment.MachineName);

                    _logger.Debug("Executing Stop command...");
                    sc.Stop();
                    // WaitForStatus throws System.ServiceProcess.TimeoutException if Stopped is
                    // not reached within 60 seconds. That exception falls to the catch below and
                    // produces the failed-stop message.
                    sc.WaitForStatus(ServiceControllerStatus.Stopped,
                        TimeSpan.FromSeconds(60));
                    OnPropertyChanged("Status");
                    _logger.Debug("Execution finished");
                });

                _viewModel.Dispatcher.Invoke(() =>
                        _viewModel.Messages = Resources.Message_ServiceStopped,
                    System.Windows.Threading.DispatcherPriority.DataBind
                );
            }
            catch (Exception e)
            {
                _logger.Error(e, $"FAILED stopping the service!");
                // The exception text is appended after a line break, so the failed-stop text
                // appears with the exception's message on the next line.
                _viewModel.Messages =
                    $"{Resources.Message_FailedStopService}\n{e.Message}";
            }
            finally
            {
                // Cleared in finally so that the progress indicator hides after success and after
                // any failure.
                ShowProgress = false;
            }
        }

        private async void ExecuteRestartServiceCommand(object o)
        {
            _logger.Info($"Restarting the Service '{ServiceName}' " +
                         $"on machine '{Environment.MachineName}'");
            // Tells the catch which phase failed. It stays false until the service has reached
            // Stopped, so an exception from Stop or its wait gives the failed-stop message, and
            // one from Start or its wait gives the failed-start message.
            bool start = false;

            try
            {
                _viewModel.Dispatcher.Invoke(() =>
                    _viewModel.Messages = Resources.Message_StoppingService,
                    System.Windows.Threading.DispatcherPriority.DataBind
                );

                await Task.Run(() =>
                {
                    Dispatcher.Invoke(() => ShowProgress = true);

                    ServiceController sc =
                        new ServiceController(ServiceName, Environment.MachineName);

                    _logger.Debug("Executing Stop command...");
                    sc.Stop();
                    // This wait has no timeout, so it lasts until the service reports Stopped;
                    // only the later wait for Running is bounded at 60 seconds.
                    sc.WaitForStatus(ServiceControllerStatus.Stopped);
                    Dispatcher.Invoke(() => OnPropertyChanged("Status"));
                    start = true;

                    // Switches the status text to starting once the stop phase has completed.
                    _viewModel.Messages = Resources.Message_StartingService;
                    _logger.Debug("Executing Start command...");
                    sc.Start();
                    sc.WaitForStatus(ServiceControllerStatus.Running,
                        TimeSpan.FromSeconds(60));
                    Dispatcher.Invoke(() => OnPropertyChanged("Status"));

                    _logger.Debug("Execution finished");
                });

                _viewModel.Dispatcher.Invoke(() =>
                        _viewModel.Messages = Resources.Message_ServiceStarted,
                    System.Windows.Threading.DispatcherPriority.DataBind
                );
            }
            catch (Exception e)
            {
                if (start == false)
                {
                    _logger.Error(e, $"FAILED stopping the service!");
                    _viewModel.Messages =
                        $"{Resources.Message_FailedStopService}\n{e.Message}";
                }
                else
                {
                    _logger.Error(e, $"FAILED starting the service!");
                    _viewModel.Messages =
                        $"{Resources.Message_FailedStartService}\n{e.Message}";
                }
            }
            finally
            {
                ShowProgress = false;
            }
        }


        private async void ExecuteStartServiceCommand(object o)
        {
            _logger.Debug($"Starting the Service '{ServiceName}' " +
                         $"on machine '{Environment.MachineName}'");

            try
            {
                _viewModel.Dispatcher.Invoke(() =>
                        _viewModel.Messages =
                            $"{Resources.Message_StartingService}",
                    System.Windows.Threading.DispatcherPriority.DataBind
                );
                // Busy-waits for 100 spin iterations on the calling thread before the worker task
                // starts.
                Thread.SpinWait(100);

                await Task.Run(() =>
                {
                    Dispatcher.Invoke(() => ShowProgress = true);

                    ServiceController sc =
                        new ServiceController(ServiceName, Environment.MachineName);

                    _logger.Debug("Executing Start command...");
                    sc.Start();
                    sc.WaitForStatus(ServiceControllerStatus.Running,
                        TimeSpan.FromSeconds(60));
                    _logger.Debug("Execution finished");
                });

                // Raised after the await so that bindings on Status read the new service state.
                OnPropertyChanged("Status");
                _viewModel.Dispatcher.Invoke(
                    () => _viewModel.Messages = Resources.Message_ServiceStarted,
                    DispatcherPriority.DataBind
                );
            }
            catch (Exception e)
            {
                _logger.Error(e, $"FAILED starting the service!");
                _viewModel.Messages =
                    $"{Resources.Message_FailedStartService}\n{e.Message}";
            }
            finally
            {
                ShowProgress = false;
            }
        }
    }
}
