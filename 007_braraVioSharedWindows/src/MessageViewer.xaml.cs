/*
 * Keeps a list of messages fed by a message dispatcher that is resolved from the component scope.
 * Each update event wraps the incoming message in a new DisplayMessage and adds it to Messages on
 * the UI thread, and a clear event empties the list. A message leaves the list when its release
 * command fires, or when a timer pass finds it older than MessageDuration seconds. Changes to
 * Messages are made under _synclock. Dispose detaches from the dispatcher and stops the timer.
 */
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.Messaging;
using braraVio.Data.Shared;

namespace braraVio.Shared.Windows
{
    public partial class MessageViewer: IDisposable
    {
        private bool _isDisposed;

        private readonly Timer _messageTimer;
        /// <summary>
        /// Resolved during construction from ComponentFactory.CurrentScope, so that scope must
        /// already be able to supply an IMessageDispatcher when the control is created.
        /// </summary>
        private readonly IMessageDispatcher _messageDispatcher = ComponentFactory.CurrentScope.Resolve<IMessageDispatcher>();
        private readonly object _synclock = new object();

        #region Properties

        #region MessageDuration ...
        public static readonly System.Windows.DependencyProperty MessageDurationProperty = System.Windows.DependencyProperty.Register("MessageDuration", typeof(int), typeof(MessageViewer), new System.Windows.PropertyMetadata(AppSettings.Instance.GetValue("MessageDuration", 10)));
        public int MessageDuration
        {
            get;
            set;
        } = AppSettings.Instance.GetValue("MessageDuration", 10);
        #endregion MessageDuration ...
        #region MessageTimerInterval ...

        public static int MessageTimerInterval
        {
            get;
            set;
        } = 1000;
        #endregion MessageTimerInterval ...

        #endregion Properties

        #region Constructors
        public MessageViewer()
        {
            Messages = new ObservableCollection<DisplayMessage>();
            // This is a System.Threading.Timer, so its callbacks run on thread-pool threads and
            // must marshal to the UI thread. MessageTimerInterval is read here and again when the
            // callback re-arms the timer, so a change to it takes effect from the next re-arm.
            _messageTimer = new Timer(MessageTimer_Callback, this, MessageTimerInterval,MessageTimerInterval);
            InitializeComponent();
            _messageDispatcher.ClearObservers += OnClearObservers;
            _messageDispatcher.UpdateObservers += OnUpdateObservers;
        }
        public void Dispose()
        {
            Dispose(true);
        }
        /// <summary>
        /// Guarded by _isDisposed, so repeated calls do nothing. Change(-1, -1) stops further
        /// callbacks before the timer is disposed.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;
            if (disposing)
            {
                if (_messageDispatcher != null)
                {
                    _messageDispatcher.ClearObservers -= OnClearObservers;
                    _messageDispatcher.UpdateObservers -= OnUpdateObservers;
                }
                _messageTimer.Change(-1, -1);
                _messageTimer.Dispose();
            }
            _isDisposed = true;
        }
        #endregion Constructors

        #region Event Subscriptions
        private void MessageOnReleaseMessage(object sender, DisplayMessageEventArgs args)
        {
            // Removes the instance carried in the event's Message, which is the command parameter
            // and not necessarily the sender. The handler is detached first so that instance no
            // longer reports here.
            if (!(args.Message is DisplayMessage message))
                return;
            message.ReleaseMessage -= MessageOnReleaseMessage;
            lock(_synclock)
                Messages.Remove(message);
        }

        public ObservableCollection<DisplayMessage> Messages { get; }
        private void MessageTimer_Callback(object state)
        {
            try
            {
                // Disabling the timer for the length of a pass keeps callbacks from overlapping
                // while Dispatcher.Invoke blocks. If the timer is already disposed, the pass ends
                // here.
                _messageTimer.Change(-1,-1);
            }
            catch (ObjectDisposedException)
            {
                return;
            }
            int messageDuration = MessageDuration;

            // With MessageDuration at 10, a message created 12 seconds ago satisfies Created <=
            // expired and is removed. One created 8 seconds ago stays until a pass at least 2
            // seconds later.
            DateTime expired = DateTime.Now - TimeSpan.FromSeconds(messageDuration);
            try
            {
                Dispatcher?.Invoke(() =>
                {
                    try
                    {
                        lock (_synclock)
                        {
                            var deleteMessages = Messages.Where(message => message.Created <= expired).ToList();
                            if (!deleteMessages.Any())
                                return;
                            // Each expired entry is looked up in Messages by Id, detached from the
                            // release handler and removed. Entries that are not found are skipped.
                            foreach (var messageToDelete in deleteMessages.Select(message => Messages.FirstOrDefault(p => p.Id == message.Id)).Where(messageToDelete => messageToDelete!=null))
                            {
                                messageToDelete.ReleaseMessage -= MessageOnReleaseMessage;
                                Messages.Remove(messageToDelete);
                            }
                            deleteMessages.Clear();
                        }
                    }
                    catch(System.Threading.Tasks.TaskCanceledException) {/* Ignore since the app is shutting down */}
                });
            }
            catch (System.Threading.Tasks.TaskCanceledException)
            {
                /* Ignore since the app is shutting down */
                return;
            }
            finally
            {
                try
                {
                    // This runs in finally, so the timer is re-armed after the early return on
                    // cancellation as well. If Dispose has already run, the resulting
                    // ObjectDisposedException is ignored.
                    _messageTimer.Change(MessageTimerInterval, MessageTimerInterval);
                }
                catch (ObjectDisposedException)
                {
                }
            }
        }
        private void OnClearObservers(object sender, EventArgs args)
        {
            Dispatcher?.Invoke(() =>
            {
                lock (_synclock)
                    Messages.Clear();
            });
        }
        private void OnUpdateObservers(object sender, MessageUpdateEventArgs args)
        {
            Dispatcher?.Invoke(() =>
            {
                // The copy gets a new Id and a Created time of now, so MessageDuration counts from
                // when this viewer received the message.
                var message = new DisplayMessage(args.Message);
                message.ReleaseMessage += MessageOnReleaseMessage;
                lock(_synclock)
                    Messages.Add(message);
            });
        }
        #endregion Event Subscriptions

    }
}
