namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    #region Using Directives

    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands;
    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
    using braraVio.Outlook.Synchronisation.UIInfrastructure.Components;
    using braraVio.Outlook.Synchronisation.UIInfrastructure.Commands;
    using System;
    #endregion

    /// <summary>
    /// Represents an implementation of the <see cref="ISelectionStep"/> interface.
    /// </summary>
    internal abstract class SelectionStep : NotifierOld, ISelectionStep
    {
        #region Fields

        private bool _isExpanded;
        private bool _disposed;
        private bool _isDisabled;
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="SelectionStep"/>.
        /// </summary>
        protected SelectionStep()
        {
            // The command can execute only while the step is not disabled; IsDisabled re-raises
            // CanExecuteChanged so bindings refresh.
            ActivateCommand = new RelayCommand
            {
                CanExecuteCallback = p => !IsDisabled,
                ExecuteCallback = OnActivationChanged
            };
        }

        #endregion

        #region Properties

        /// <inheritdoc />
        public ISelectionStep Next
        {
            get; 
            set;
        }

        /// <inheritdoc />
        public ISelectionStep Previous
        {
            get; 
            set;
        }

        /// <inheritdoc />
        public bool IsDisabled
        {
            get
            {
                return _isDisabled;
            }

            set
            {
                if (_isDisabled == value)
                {
                    return;
                }

                // The override hook runs before PropertyChanged, so subclasses can adjust state
                // before bindings refresh.
                _isDisabled = value;
                OnIsDisabledChanged();
                OnPropertyChanged(() => IsDisabled);
                RaiseCommandCanExecuteChanged();
            }
        }

        /// <inheritdoc />
        public bool IsExpanded 
        {
            get
            {
                return _isExpanded;
            }

            set
            {
                if (_isExpanded == value)
                {
                    return;
                }

                // Same-value assignments return early, so toggling through ActivateCommand always
                // flips the state and raises exactly one notification.
                _isExpanded = value;
                OnPropertyChanged(() => IsExpanded);
                RaiseCommandCanExecuteChanged();
            }
        }

        /// <inheritdoc />
        public IRelayCommand ActivateCommand { get; private set; }

        #endregion

        protected virtual void OnIsDisabledChanged()
        {
        }

        private void OnActivationChanged(object argument)
        {
            IsExpanded = !IsExpanded;
        }

        private void RaiseCommandCanExecuteChanged()
        {
            ActivateCommand.RaiseCanExecuteChanged();
        }

        #region Destructors

        /// <summary>
        /// Finalizer path passes false, so only DisposeNative runs; managed members may already be
        /// collected at this point.
        /// </summary>
        ~SelectionStep()
        {
            Dispose(false);
        }

        #endregion

        #region IDisposable

        /// <inheritdoc />
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region Template Pattern Implementation

        /// <summary>
        /// Releases the managed and unmanaged resources acquired by the instance or just those that are not in use anymore by the inheriting layers.
        /// </summary>
        ///
        /// <param name="disposing">
        /// Defines whether the managed resources shall be released or not.
        /// </param>
        ///
        /// <remarks>
        /// To customize the disposal behavior, you should override the <see cref="M:DisposeManaged"/> and <see cref="M:DisposeNative"/> methods instead.
        /// </remarks>
        protected virtual void Dispose(bool disposing)
        {
            // Makes Dispose idempotent; repeated calls or a later finalizer run release nothing
            // twice.
            if (_disposed)
            {
                return;
            }

            if (disposing)
            {
                DisposeManaged();
            }

            DisposeNative();
            // The flag is set only after both hooks return, so an exception in a hook leaves the
            // instance undisposed and a later call retries.
            _disposed = true;
        }

        /// <summary>
        /// Decides whether the managed resources shall be released.
        /// </summary>
        /// 
        /// <remarks>
        /// When overriding, ensure the base method is called BEFORE the other management code is executed.
        /// </remarks>
        protected virtual void DisposeManaged()
        {
        }

        /// <summary>
        /// Decides whether the the unmanaged resources shall be released.
        /// </summary>
        /// 
        /// <remarks>
        /// When overriding, ensure the inheriting classes method is called BEFORE the other management code is executed.
        /// </remarks>
        protected virtual void DisposeNative()
        {
        }
        #endregion
    }
}
