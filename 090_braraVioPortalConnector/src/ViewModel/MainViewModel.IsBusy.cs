namespace braraVio.PortalConnector.ViewModel
{
    public partial class MainViewModel
    {
        private bool _isBusy;

        /// <summary>
        /// Whether a command is talking to the service (connecting, disconnecting, registering a domain).
        /// </summary>
        public bool IsBusy
        {
            get => _isBusy;
            set
            {
                _isBusy = value;
                OnPropertyChanged(nameof(IsBusy));
            }
        }
    }
}
