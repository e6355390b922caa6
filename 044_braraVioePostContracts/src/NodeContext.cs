/*
 * Base view model for a tree node. It holds child nodes, a SmartCollection of elements, bindable
 * display state and a busy counter guarded by a lock. It also wires five RelayCommands to virtual
 * hooks and to dialogs that show and then clear Exception or WarnMessage. Setters compare against
 * the stored value and raise PropertyChanged through NotificationObject only on a change.
 * Subclasses supply GetModuleInfo and override the drag, drop, update and context-menu hooks,
 * which do nothing here. Changes to Elements are raised again as ElementsCollectionChanged with
 * this node as the sender.
 */
using braraVio.ePost.Contracts.DragDrop;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace braraVio.ePost.Contracts
{
    public abstract class NodeContext : NotificationObject, IUpdateReceiver, IStateObserver, IProgressAware, IFailureAware, IDropTarget, IDragSource
    {
        private readonly ObservableCollection<Control> _contextMenu = new ObservableCollection<Control>();
        /// <summary>
        /// Guards only _busyOps; property notifications are raised outside this lock.
        /// </summary>
        private readonly object _mutex = new object();
        /// <summary>
        /// Number of pending operations; IsBusy is true while it is above zero.
        /// </summary>
        private int _busyOps;
        private int _displayCount;
        private string _displayName;
        private Exception _exception;
        private FontWeight _fontWeight;
        /// <summary>
        /// Nodes start enabled; all other flags start false.
        /// </summary>
        private bool _isEnabled = true;
        private bool _isExpanded;
        private bool _isProgressive;
        private bool _isSelected;
        private double _progress;
        private string _progressBarToolTip;
        private string _warnMessage;

        protected NodeContext()
        {
            Children = new ObservableCollection<NodeContext>();
            Elements = new SmartCollection<object>();
            // Forwards the collection's events so subscribers receive this node as sender rather
            // than the collection.
            Elements.CollectionChanged += (sender, e) => OnElementsCollectionChanged(e);
            ClickCommand = new RelayCommand
            {
                CanExecuteCallback = p => true,
                ExecuteCallback = p => Clicked(p)
            };
            // CanExecute reads IsNotBusy each time it is queried, so Update cannot run through the
            // command while the counter is above zero.
            UpdateCommand = new RelayCommand
            {
                CanExecuteCallback = p => IsNotBusy,
                ExecuteCallback = p => Update()
            };
            DoubleClickCommand = new RelayCommand
            {
                CanExecuteCallback = p => true,
                ExecuteCallback = p => DoubleClicked(p)
            };
            // Ignores the command parameter and shows the current Exception property instead.
            ShowExceptionCommand = new RelayCommand
            {
                CanExecuteCallback = p => true,
                ExecuteCallback = p => ShowExceptionWindow(p)
            };
            // Unlike the warning dialog, this command takes its message text from the command
            // parameter.
            ShowWarningCommand = new RelayCommand
            {
                CanExecuteCallback = p => true,
                ExecuteCallback = p => ShowWarningWindow(p)
            };
            // Default tooltip for the progress bar; subclasses can assign another one.
            ProgressBarToolTip = "Nachrichten werden geladen";
        }

        private void ShowWarningWindow(object o)
        {
            // A non-string parameter shows nothing and leaves WarnMessage unchanged.
            if (!(o is string message)) return;
            MessageBox.Show(Application.Current.MainWindow, message);
            // MessageBox.Show blocks until the dialog closes, so the warning is cleared only after
            // the user has seen it; it becomes empty, not null.
            WarnMessage = string.Empty;
        }

        private void ShowExceptionWindow(object o)
        {
            Exception ex = Exception;
            if (ex == null) return;
            MessageBox.Show(Application.Current.MainWindow, ex.ToString());
            // Clearing Exception raises PropertyChanged, so bound error indicators can hide after
            // the dialog closes.
            Exception = null;
        }

        public abstract ModuleInfo GetModuleInfo();

        /// <summary>
        /// Parent and Root are plain settable properties; nothing here keeps them in step with
        /// Children.
        /// </summary>
        public virtual NodeContext Parent { get; set; }

        public virtual NodeContext Root { get; set; }

        public ObservableCollection<NodeContext> Children { get; private set; }
        public SmartCollection<object> Elements { get; private set; }
        public ICommand UpdateCommand { get; private set; }
        public ICommand DoubleClickCommand { get; private set; }
        public ICommand ClickCommand { get; private set; }
        public ICommand ShowExceptionCommand { get; private set; }
        /// <summary>
        /// This command alone has a public setter, so a subclass or caller can replace it.
        /// </summary>
        public ICommand ShowWarningCommand { get; set; }

        public virtual int DisplayCount
        {
            get { return _displayCount; }
            set
            {
                if (_displayCount == value) return;
                _displayCount = value;
                OnPropertyChanged(() => DisplayCount);
            }
        }

        public virtual FontWeight FontWeight
        {
            get { return _fontWeight; }
            set
            {
                if (_fontWeight == value) return;
                _fontWeight = value;
                OnPropertyChanged(() => FontWeight);
            }
        }

        public bool IsExpanded
        {
            get { return _isExpanded; }
            set
            {
                if (_isExpanded == value) return;
                _isExpanded = value;
                OnPropertyChanged(() => IsExpanded);
            }
        }

        public bool IsEnabled
        {
            get { return _isEnabled; }
            set
            {
                if (value == _isEnabled) return;
                _isEnabled = value;
                OnPropertyChanged(() => IsEnabled);
            }
        }

        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                if (_isSelected == value) return;
                _isSelected = value;
                OnPropertyChanged(() => IsSelected);
                // PropertyChanged is raised before SelectionChanged.
                OnSelectionChanged(EventArgs.Empty);
            }
        }

        public string DisplayName
        {
            get { return _displayName; }
            set
            {
                if (_displayName == value) return;
                _displayName = value;
                OnPropertyChanged(() => DisplayName);
            }
        }

        /// <summary>
        /// Null by default, meaning the node has no image unless a subclass overrides this.
        /// </summary>
        public virtual Uri ImageUri => null;

        public bool IsNotBusy => !IsBusy;

        public ObservableCollection<Control> ContextMenuItems
        {
            get
            {
                // Every read clears the same collection and rebuilds it through
                // InitializeContextMenu, so the menu reflects state at read time and earlier items
                // do not pile up.
                _contextMenu.Clear();
                InitializeContextMenu(_contextMenu);
                return _contextMenu;
            }
        }

        public bool IsProgressive
        {
            get { return _isProgressive; }
            set
            {
                if (_isProgressive == value) return;
                _isProgressive = value;
                OnPropertyChanged(() => IsProgressive);
            }
        }

        public double Progress
        {
            get { return _progress; }
            set
            {
                // Only values within double.Epsilon of the stored one are skipped, so in practice
                // only exact repeats (for example setting 0.5 twice) raise nothing.
                if (Math.Abs(_progress - value) <= double.Epsilon) return;
                _progress = value;
                OnPropertyChanged(() => Progress);
            }
        }

        public string ProgressBarToolTip
        {
            get { return _progressBarToolTip; }
            set
            {
                if (value == _progressBarToolTip) return;
                _progressBarToolTip = value;
                OnPropertyChanged(() => ProgressBarToolTip);
            }
        }

        public Exception Exception
        {
            get { return _exception; }
            set
            {
                // Compares references, so a different exception with the same message still raises
                // PropertyChanged.
                if (_exception == value) return;
                _exception = value;
                OnPropertyChanged(() => Exception);
            }
        }

        public string WarnMessage
        {
            get { return _warnMessage; }
            set
            {
                if (value == _warnMessage) return;
                _warnMessage = value;
                OnPropertyChanged(() => WarnMessage);
            }
        }

        [SuppressMessage("Microsoft.Concurrency",
            "CA8001:AvoidCodeThatRequiresUsageReview",
            Justification = "Concurrent write access to _busyOps is synchronized.")]
        public void IncrementBusyCounter()
        {
            // Increments under the lock so concurrent callers don't lose counts.
            lock (_mutex)
            {
                _busyOps++;
            }
            // Both IsBusy and IsNotBusy are raised on the calling thread after the lock is
            // released.
            OnPropertyChanged(() => IsBusy);
            OnPropertyChanged(() => IsNotBusy);
        }

        [SuppressMessage("Microsoft.Concurrency",
            "CA8001:AvoidCodeThatRequiresUsageReview",
            Justification = "Concurrent write access to _busyOps is synchronized.")]
        public void DecrementBusyCounter()
        {
            lock (_mutex)
            {
                // Clamped at zero: extra decrements leave the counter at 0 rather than going
                // negative.
                if (_busyOps > 0)
                {
                    _busyOps--;
                }
            }
            OnPropertyChanged(() => IsBusy);
            OnPropertyChanged(() => IsNotBusy);
        }

        [SuppressMessage("Microsoft.Concurrency",
            "CA8001:AvoidCodeThatRequiresUsageReview",
            Justification = "Concurrent write access to _busyOps is synchronized.")]
        public void ClearBusyCounter()
        {
            lock (_mutex)
            {
                // Resets all pending operations at once, for example after cancelling them.
                _busyOps = 0;
            }
            OnPropertyChanged(() => IsBusy);
            OnPropertyChanged(() => IsNotBusy);
        }

        [SuppressMessage("Microsoft.Design",
            "CA1062:ValidateArgumentsOfPublicMethods",
            Justification = "assumed not null")]
        public bool IsBusy
        {
            get
            {
                // Reads under the same lock that guards the writes.
                lock (_mutex)
                {
                    return _busyOps > 0;
                }
            }
        }

        /// <summary>
        /// Called by UpdateCommand; subclasses override it to reload their data.
        /// </summary>
        public virtual void Update()
        {
            // nothing
        }

        #region IDropTarget Implementation
        public virtual void DragOver(IDropInfo dropInfo)
        {
            // nothing
        }

        public virtual void Drop(IDropInfo dropInfo)
        {
            // nothing
        }
        #endregion

        #region IDragSource Implementation
        public virtual void StartDrag(IDragInfo dragInfo)
        {
        }

        public virtual void Dropped(IDropInfo dropInfo)
        {
        }
        #endregion

        public event EventHandler<NotifyCollectionChangedEventArgs> ElementsCollectionChanged;

        protected virtual void OnElementsCollectionChanged(
            NotifyCollectionChangedEventArgs e)
        {
            // The handler is copied to a local so it cannot change between the null check and the
            // call.
            EventHandler<NotifyCollectionChangedEventArgs> handler =
                ElementsCollectionChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        public event EventHandler SelectionChanged;
       
        protected virtual void OnSelectionChanged(EventArgs e)
        {
            EventHandler handler = SelectionChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        public event EventHandler UpdateCompleted;
        /// <summary>
        /// Public so that code outside the node can signal that an update has completed.
        /// </summary>
        public virtual void OnUpdateCompleted()
        {
            if (UpdateCompleted != null)
            {
                UpdateCompleted(this, new EventArgs());
            }
        }

        public virtual void Clicked(object parameter)
        {
        }

        public virtual void DoubleClicked(object parameter)
        {
        }

        /// <summary>
        /// Receives an already cleared list each time ContextMenuItems is read; overrides add their
        /// menu controls here.
        /// </summary>
        protected virtual void InitializeContextMenu(IList<Control> items)
        {
        }

        /// <summary>
        /// GetExecutingAssembly reports the assembly that holds this getter, so without an override
        /// every node gets the same version.
        /// </summary>
        public virtual Version Version => Assembly.GetExecutingAssembly().GetName().Version;

        /// <summary>
        /// Empty by default; subclasses override it.
        /// </summary>
        public virtual string Warning => string.Empty;
    }
}
