/*
 * Keeps a controller's export option flags and metadata options, and raises change events only
 * when a new value differs from the current one. It also relays progress, sub-progress,
 * progress-control and user-message notifications to subscribers. Each public event adds and
 * removes through a private backing event, so both disposal paths can walk the invocation lists
 * and detach every handler. Derived classes supply the Logger, raise notifications through the
 * protected On* methods, and change options only through the protected setters, which is what
 * fires the change events.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using log4net;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.SqlExport.Engine.ComponentModel;
using MetadataExportOptions = braraVio.SqlExport.Engine.ComponentModel.MetadataExportOptions;

namespace braraVio.SqlExport.Engine.Controllers
{
    /// <summary>
    /// Combines progress, user message and option change notification behavior.
    /// </summary>
    public abstract class ControllerBase : IDisposable, IAsyncDisposable
    {
        #region Fields

        /// <summary>
        /// Backing value for Options; assign it through the Options setter so that OptionsChanged
        /// is raised.
        /// </summary>
        private ExportOptionsInternal _options;
        private MetadataExportOptions _metadataOptions;
        /// <summary>
        /// Set by Dispose(bool); later calls to Dispose(bool) then return at once.
        /// </summary>
        private bool _isDisposed;

        /// <summary>
        /// Supplied by each derived class; OnUserMessage writes to it before raising UserMessage,
        /// so it must be usable before the first message is sent.
        /// </summary>
        protected abstract ILog Logger { get; }

        #endregion

        #region Events

        /// <summary>
        /// A MetadataOptionsChanged event is only raised if the option is changed.
        /// </summary>
        public event EventHandler<MetadataOptionsChangedEventArgs> MetadataOptionsChanged
        {
            // Every public event forwards to its private backing event, because only the backing
            // event exposes the invocation list that disposal clears.
            add { _metadataOptionsChanged += value; }
            remove { _metadataOptionsChanged -= value; }
        }

        /// <summary>
        /// A NotifyProgress event is always raised, no matter of the DisableProgressEvents option.
        /// </summary>
        public event EventHandler<ProgressEventArgs> NotifyProgress
        {
            add { _notifyProgress += value; }
            remove { _notifyProgress -= value; }
        }

        public event EventHandler<ProgressEventArgs> NotifySubProgress
        {
            add { _notifySubProgress += value; }
            remove { _notifySubProgress -= value; }
        }
        
        /// <summary>
        /// A OptionsChanged event is only raised if the option is changed.
        /// </summary>
        public event EventHandler<OptionsChangedEventArgs> OptionsChanged
        {
            add { _optionsChanged += value; }
            remove { _optionsChanged -= value; }
        }

        public event EventHandler<ProgressControlEventArgs> ProgressControl
        {
            add { _progressControl += value; }
            remove { _progressControl -= value; }
        }

        public event EventHandler<ProgressControlEventArgs> SubProgressControl
        {
            add { _subProgressControl += value; }
            remove { _subProgressControl -= value; }
        }

        public event EventHandler<UserMessageEventArgs> UserMessage
        {
            add { _userMessage += value; }
            remove { _userMessage -= value; }
        }

        #endregion

        #region EventHandling

        /// <summary>
        /// Backing events; these are the fields the On* methods invoke and the disposal methods
        /// empty.
        /// </summary>
        private event EventHandler<OptionsChangedEventArgs> _optionsChanged;
        private event EventHandler<MetadataOptionsChangedEventArgs> _metadataOptionsChanged;
        private event EventHandler<ProgressEventArgs> _notifyProgress;
        private event EventHandler<ProgressEventArgs> _notifySubProgress;
        private event EventHandler<ProgressControlEventArgs> _progressControl;
        private event EventHandler<ProgressControlEventArgs> _subProgressControl;
        private event EventHandler<UserMessageEventArgs> _userMessage;

        /// <summary>
        /// Raises the OptionsChanged event
        /// </summary>
        /// <param name="oldOptions">Old Options</param>
        /// <param name="newOptions">New Options</param>
        protected void OnOptionsChanged(ExportOptionsInternal oldOptions, ExportOptionsInternal newOptions)
        {
            // The null-conditional invoke skips the event when nobody has subscribed.
            _optionsChanged?.Invoke(this, new OptionsChangedEventArgs(oldOptions, newOptions));
        }

        /// <summary>
        /// Raises the MetadataOptionsChanged event
        /// </summary>
        /// <param name="oldOptions">Old Options</param>
        /// <param name="newOptions">New Options</param>
        protected void OnMetadataOptionsChanged(MetadataExportOptions oldOptions, MetadataExportOptions newOptions)
        {
            _metadataOptionsChanged?.Invoke(this, new MetadataOptionsChangedEventArgs(oldOptions, newOptions));
        }

        /// <summary>
        /// Raises the NotifyProgress event
        /// </summary>
        /// <param name="current">Current value</param>
        /// <param name="total">Total value</param>
        protected virtual void OnNotifyProgress(int current, int total)
        {
            // Wraps the two counts in new args, e.g. current 3 and total 10 become Current = 3,
            // Total = 10.
            _notifyProgress?.Invoke(this, new ProgressEventArgs { Current = current, Total = total });
        }

        /// <summary>
        /// Passes the caller's args object on unchanged instead of building a new one.
        /// </summary>
        protected virtual void OnNotifyProgress(ProgressEventArgs args)
        {
            _notifyProgress?.Invoke(this, args);
        }

        /// <summary>
        /// Raises the NotifySubProgress event
        /// </summary>
        /// <param name="current">Current value</param>
        /// <param name="total">Total value</param>
        protected virtual void OnNotifySubProgress(int current, int total)
        {
            _notifySubProgress?.Invoke(this, new ProgressEventArgs { Current = current, Total = total });
        }

        protected virtual void OnNotifySubProgress(ProgressEventArgs args)
        {
            _notifySubProgress?.Invoke(this, args);
        }

        /// <summary>
        /// The header defaults to an empty string when only an action is given.
        /// </summary>
        protected void OnProgressControl(ProgressControlAction action, string header = "")
        {
            _progressControl?.Invoke(this, new ProgressControlEventArgs(action, header));
        }

        protected void OnSubProgressControl(ProgressControlAction action, string header = "")
        {
            _subProgressControl?.Invoke(this, new ProgressControlEventArgs(action, header));
        }

        /// <summary>
        /// Uses this controller as sender by delegating to the overload below.
        /// </summary>
        protected void OnSubProgressControl(ProgressControlEventArgs args)
        {
            OnSubProgressControl(this, args);
        }

        /// <summary>
        /// Keeps whatever sender the caller passes, so args from another object can be re-raised
        /// with their original sender.
        /// </summary>
        protected void OnSubProgressControl(object sender, ProgressControlEventArgs args)
        {
            _subProgressControl?.Invoke(sender, args);
        }

        /// <summary>
        /// Raises the UserMessage event
        /// </summary>
        /// <param name="message">Message</param>
        /// <param name="severity">Severity</param>
        protected virtual void OnUserMessage(string message = "", UserMessageSeverity severity = UserMessageSeverity.Trace)
        {
            // Logs at Debug level before raising, so the message is recorded even when UserMessage
            // has no subscribers.
            Logger.Debug($"UserMessage: [{severity}] {message}");
            _userMessage?.Invoke(this, new UserMessageEventArgs(message, severity));
        }

        protected virtual void OnUserMessage(object sender, UserMessageEventArgs args)
        {
            // Unlike the message overload above, this one forwards existing args and writes
            // nothing to the log.
            _userMessage?.Invoke(sender, args);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets and sets options
        /// </summary>
        public ExportOptionsInternal Options
        {
            get => _options;
            protected set
            {
                // When the value is equal, nothing is stored and no event fires; e.g. SetOption
                // with a flag that is already set yields the same value and raises nothing.
                if (_options == value)
                    return;

                var oldOptions = _options;
                _options = value;
                // Raised after the field is assigned, so a handler that reads Options sees the new
                // value.
                OnOptionsChanged(oldOptions, _options);
            }
        }

        public MetadataExportOptions MetadataOptions
        {
            get => _metadataOptions;
            protected set
            {
                // Same rule as Options: an equal value raises no MetadataOptionsChanged.
                if (_metadataOptions == value)
                    return;

                var oldOptions = _metadataOptions;
                _metadataOptions = value;
                OnMetadataOptionsChanged(oldOptions, _metadataOptions);
            }
        }

        #endregion

        #region IDisposable

        /// <summary>
        /// Runs the managed clean-up path, then tells the garbage collector no finalizer call is
        /// needed.
        /// </summary>
        public virtual void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// Derived classes can override this method to execute clean-up logic when the object is disposing.
        /// </summary>
        /// <param name="disposing"></param>
        protected virtual void Dispose(bool disposing)
        {
            // Makes repeated disposal a no-op.
            if (_isDisposed)
                return;

            // Handlers are detached only on the managed path; Dispose(false) just marks the
            // instance disposed.
            if (disposing)
            {
                // detach all event handlers
                if (_userMessage != null)
                {
                    // GetInvocationList returns a separate array, so removing handlers from the
                    // event inside the loop does not change the array being iterated.
                    foreach (var handler in _userMessage.GetInvocationList().OfType<EventHandler<UserMessageEventArgs>>())
                    {
                        _userMessage -= handler;
                    }
                }

                if (_optionsChanged != null)
                {
                    foreach (var handler in _optionsChanged.GetInvocationList().OfType<EventHandler<OptionsChangedEventArgs>>())
                    {
                        _optionsChanged -= handler;
                    }
                }

                if (_metadataOptionsChanged != null)
                {
                    foreach (var handler in _metadataOptionsChanged.GetInvocationList().OfType<EventHandler<MetadataOptionsChangedEventArgs>>())
                    {
                        _metadataOptionsChanged -= handler;
                    }
                }

                if (_notifyProgress != null)
                {
                    foreach (var handler in _notifyProgress.GetInvocationList().OfType<EventHandler<ProgressEventArgs>>())
                    {
                        _notifyProgress -= handler;
                    }
                }

                if (_notifySubProgress != null)
                {
                    foreach (var handler in _notifySubProgress.GetInvocationList().OfType<EventHandler<ProgressEventArgs>>())
                    {
                        _notifySubProgress -= handler;
                    }
                }

                if (_progressControl != null)
                {
                    foreach (var handler in _progressControl.GetInvocationList().OfType<EventHandler<ProgressControlEventArgs>>())
                    {
                        _progressControl -= handler;
                    }
                }

                if (_subProgressControl != null)
                {
                    foreach (var handler in _subProgressControl.GetInvocationList().OfType<EventHandler<ProgressControlEventArgs>>())
                    {
                        _subProgressControl -= handler;
                    }
                }
            }

            // Indicate that the instance has been disposed.
            _isDisposed = true;
        }
        #endregion


        /// <summary>
        /// Method for asynchronous disposal (optional override)
        /// </summary>
        public virtual async ValueTask DisposeAsync()
        {
            // Perform async cleanup.
            await DisposeAsyncCore();

            // Dispose of unmanaged resources.
            Dispose(false);

            // Suppress finalization.
            GC.SuppressFinalize(this);
        }

        // Private async disposal method
        private async ValueTask DisposeAsyncCore()
        {
            // Detaches the same seven handler lists as Dispose(true), but on a thread-pool task;
            // DisposeAsync then calls Dispose(false), which only sets the disposed flag.
            await Task.Run(() =>
            {
                
                if (_userMessage != null)
                {
                    foreach (var handler in _userMessage.GetInvocationList().OfType<EventHandler<UserMessageEventArgs>>())
                    {
                        _userMessage -= handler;
                    }
                }

                if (_optionsChanged != null)
                {
                    foreach (var handler in _optionsChanged.GetInvocationList().OfType<EventHandler<OptionsChangedEventArgs>>())
                    {
                        _optionsChanged -= handler;
                    }
                }

                if (_metadataOptionsChanged != null)
                {
                    foreach (var handler in _metadataOptionsChanged.GetInvocationList().OfType<EventHandler<MetadataOptionsChangedEventArgs>>())
                    {
                        _metadataOptionsChanged -= handler;
                    }
                }

                if (_notifyProgress != null)
                {
                    foreach (var handler in _notifyProgress.GetInvocationList().OfType<EventHandler<ProgressEventArgs>>())
                    {
                        _notifyProgress -= handler;
                    }
                }

                if (_notifySubProgress != null)
                {
                    foreach (var handler in _notifySubProgress.GetInvocationList().OfType<EventHandler<ProgressEventArgs>>())
                    {
                        _notifySubProgress -= handler;
                    }
                }

                if (_progressControl != null)
                {
                    foreach (var handler in _progressControl.GetInvocationList().OfType<EventHandler<ProgressControlEventArgs>>())
                    {
                        _progressControl -= handler;
                    }
                }

                if (_subProgressControl != null)
                {
                    foreach (var handler in _subProgressControl.GetInvocationList().OfType<EventHandler<ProgressControlEventArgs>>())
                    {
                        _subProgressControl -= handler;
                    }
                }


            });
        }

        /// <summary>
        /// Checks whether the passed option value is set.
        /// </summary>
        /// <param name="option">Option to check</param>
        /// <returns>Returns true if <var>option</var> is set.</returns>
        public bool IsOptionSet(ExportOptionsInternal option)
        {
            // True if any bit of option is also in Options; e.g. option A|B with Options holding
            // only A gives true. An option of zero always gives false.
            return (Options & option) != 0;
        }

        /// <summary>
        /// Checks whether the passed option value is not set.
        /// </summary>
        /// <param name="option">Option to check</param>
        /// <returns>Returns true if <var>option</var> is not set.</returns>
        public bool IsOptionNotSet(ExportOptionsInternal option)
        {
            // Plain negation, so with a multi-bit option it is true only when none of its bits are
            // set.
            return !IsOptionSet(option);
        }

        /// <summary>
        /// Sets an Options value
        /// </summary>
        /// <param name="option">Option to set</param>
        public void SetOption(ExportOptionsInternal option)
        {
            // Goes through the Options setter, so OptionsChanged fires only if the flag was not
            // already present.
            Options |= option;
        }


        #region Constructors

        /// <summary>
        /// Initializes a new instance of the ControllerBase class.
        /// </summary>
        /// <param name="options">A set of options.</param>
        protected ControllerBase(ExportOptionsInternal options)
        {
            // No handler can be attached while the constructor runs, so any OptionsChanged raised
            // here reaches no one. MetadataOptions keeps its default value.
            Options = options;
        }

        /// <summary>
        /// Initializes a new instance of the ControllerBase class.
        /// </summary>
        /// <param name="metadataOptions">A set of metadata options.</param>
        protected ControllerBase(MetadataExportOptions metadataOptions)
        {
            // Options keeps its default value with this constructor.
            MetadataOptions = metadataOptions;
        }

        #endregion
    }
}
