using System;
using Autofac;
using braraVio.OrgDataFacade.Public;

namespace braraVio.Web.Provider
{
    using Public;

    /// <summary>
    ///     The provider adapter class.
    /// </summary>
    public class ProviderAdapter : IProviderAdapter
    {
        #region Fields

        /// <summary>
        ///     Gets or sets a value indicating whether the object has been disposed.
        /// </summary>
        /// <value>A value indicating whether the object has been disposed.</value>
        private bool _isDisposed;

        /// <summary>
        ///     The adapter's state.
        /// </summary>
        private ProviderState _state;

        #endregion

        #region Events

        /// <summary>
        ///     The state changed event handler.
        /// </summary>
        private event EventHandler<StateChangedEventArgs> _stateChanged;

        /// <summary>
        ///     Event triggered when the state transitions.
        /// </summary>
        /// <see cref="ProviderState" />
        public event EventHandler<StateChangedEventArgs> StateChanged
        {
            add { _stateChanged += value; }
            remove { _stateChanged -= value; }
        }

        /// <summary>
        ///     The handler for the StateChanged event.
        /// </summary>
        /// <param name="oldState">The state transitioned from.</param>
        /// <param name="newState">The state transitioned to.</param>
        protected virtual void OnStateChanged(ProviderState oldState, ProviderState newState)
        {
            // The handler is copied to a local first, so a subscriber removed on another thread
            // between the null check and the call cannot leave a null delegate to invoke.
            EventHandler<StateChangedEventArgs> handler = _stateChanged;
            if (handler != null)
            {
                handler(this, new StateChangedEventArgs { OldState = oldState, NewState = newState });
            }
        }

        #endregion

        #region Implementation of IProviderAdapter

        /// <summary>
        ///     Gets the creation time.
        /// </summary>
        /// <value>The creation time.</value>
        /// <see cref="System.DateTime" />
        public DateTime Created { get; }

        /// <summary>
        /// Gets or sets the current culture name.
        /// </summary>
        public string CurrentCultureName { get; set; }

        /// <summary>
        ///     Gets or sets the host address.
        /// </summary>
        /// <value>The host address.</value>
        public string HostAddress { get; set; }

        /// <summary>
        ///     Gets or sets the provider.
        /// </summary>
        /// <value>The provider.</value>
        /// <see cref="IOrgDataProvider" />
        public IOrgDataProvider Provider { get; set; }

        /// <summary>
        ///     Gets or sets the scope.
        /// </summary>
        /// <value>The scope.</value>
        /// <see cref="Autofac.ILifetimeScope" />
        public ILifetimeScope Scope { get; set; }

        /// <summary>
        ///     Gets the adapter's current state.
        /// </summary>
        /// <value>The provider state.</value>
        /// <see cref="ProviderState" />
        public ProviderState State
        {
            get { return _state; }
            private set
            {
                // Setting the current state again raises no event, so subscribers see only real
                // transitions.
                if (_state == value) return;

                // The old value is captured before assignment so handlers receive both ends of the
                // transition. State already holds the new value when handlers run.
                ProviderState oldState = _state;
                _state = value;
                OnStateChanged(oldState, value);
            }
        }

        /// <summary>
        ///     Gets or sets the web session id.
        /// </summary>
        /// <value>The web session id.</value>
        public Guid WebSessionId { get; set; }

        #endregion

        #region Implementation of IDisposable

        /// <summary>
        ///     Dispose the worker instance.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        ///     Disposes the specified disposing.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> [disposing].</param>
        protected virtual void Dispose(bool disposing)
        {
            // Repeated Dispose calls return here, so this adapter disposes its provider at most
            // once.
            if (_isDisposed) return;

            if (disposing)
            {
                // Provider may be null if SetProvider was never called. Only Provider is disposed
                // here; Scope is not.
                if (Provider != null) Provider.Dispose();
            }

            _isDisposed = true;
        }

        #endregion

        #region Public methods

        /// <summary>
        ///     Sets the supplied provider for this instance.
        /// </summary>
        /// <param name="provider">The provider.</param>
        /// <param name="state">The adapter state after provider setting.</param>
        public void SetProvider(IOrgDataProvider provider, ProviderState state)
        {
            // The provider is assigned before the state changes, so StateChanged handlers already
            // see the new provider. Passing the current state again changes only the provider and
            // raises no event.
            Provider = provider;
            State = state;
        }

        /// <summary>
        ///     Sets the state of this instance.
        /// </summary>
        /// <param name="state">The new state for this adapter.</param>
        public void SetState(ProviderState state) => State = state;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        ///     Initializes a new instance of the <see cref="ProviderAdapter" /> class.
        /// </summary>
        /// <param name="webSessionId">The web session identifier.</param>
        /// <param name="scope">The lifetime scope.</param>
        /// <see cref="System.Guid" />
        /// <see cref="ILifetimeScope" />
        public ProviderAdapter(Guid webSessionId, ILifetimeScope scope)
        {
            // Creation time is taken in UTC.
            Created = DateTime.UtcNow;
            Scope = scope;
            WebSessionId = webSessionId;
        }

        #endregion
    }
}
