using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace braraVio.Common.ServiceModel
{
    using log4net;
    using braraVio.Common.ServiceModel.ComponentModel;
    using braraVio.Common.ServiceModel.Properties;

    public class HeartbeatObserver : IHeartbeatObserver, IDisposable
    {
        /// <summary>The default observing interval in milliseconds.</summary>
        public const int DefaultInterval = /* 10 seconds */ 10000; // In milliseconds

        private static readonly ILog _logger =
            LoggerExtensions.Logger(typeof(HeartbeatObserver));

        // --- FIELDS ---

        private bool _isDisposed;
        readonly private object _syncObject = new object();
        readonly private Timer _heartbeatTimer;

        // --- EVENTS ---

        private event EventHandler<HeartbeatEventArgs> _heartbeatFailed;

        /// <summary>Occurs when [heartbeat failed].</summary>
        public event EventHandler<HeartbeatEventArgs> HeartbeatFailed
        {
            add     { this._heartbeatFailed += value; }
            remove  { this._heartbeatFailed -= value; }
        }

        /// <summary>Called when [heartbeat failed].</summary>
        /// <param name="observable">The observable.</param>
        /// <param name="status">The status.</param>
        protected virtual void OnHeartbeatFailed(
            IHeartbeatObservable observable, HeartbeatStatus status)
        {
            this._heartbeatFailed?.Invoke(this, new HeartbeatEventArgs(observable, status));
        }

        private event EventHandler<HeartbeatEventArgs> _heartbeatSucceeded;

        /// <summary>Occurs when [heartbeat succeeded].</summary>
        public event EventHandler<HeartbeatEventArgs> HeartbeatSucceeded
        {
            add     { this._heartbeatSucceeded += value; }
            remove  { this._heartbeatSucceeded -= value; }
        }

        /// <summary>Called when [heartbeat succeeded].</summary>
        /// <param name="observable">The observable.</param>
        /// <param name="status">The status.</param>
        protected virtual void OnHeartbeatSucceeded(
            IHeartbeatObservable observable, HeartbeatStatus status)
        {
            this._heartbeatSucceeded?.Invoke(this, new HeartbeatEventArgs(observable, status));
        }

        // --- PROPERTIES ---

        /// <summary>Gets the number of observables.</summary>
        /// <value>The count.</value>
        public int Count
        {
            get { return this.Observables.Count; }
        }

        /// <summary>
        /// Gets or sets the observing interval in milliseconds.
        /// </summary>
        /// <value>The interval.</value>
        public int Interval { get; set; }

        /// <summary>Gets a value indicating whether this instance is observing.</summary>
        /// <value><c>true</c> if this instance is observing; otherwise, <c>false</c>.</value>
        public bool IsObserving { get; private set; }

        /// <summary>Gets the keys.</summary>
        /// <value>The keys.</value>
        public IEnumerable<string> Keys
        {
            get { return this.Observables.Keys; }
        }

        /// <summary>Gets the observables concurrent dictionary.</summary>
        /// <value>The observables concurrent dictionary.</value>
        protected ConcurrentDictionary<string, IHeartbeatObservable> Observables { get; }

        // --- METHODS (PUBLIC) ---

        /// <summary>Adds the specified observable.</summary>
        /// <param name="observable">The observable.</param>
        /// <returns></returns>
        public bool Add(IHeartbeatObservable observable)
        {
            Guard.ArgumentNotNull(observable, nameof(observable));

            if (string.IsNullOrEmpty(observable.HeartbeatName))
            {
                observable.HeartbeatName = Guid.NewGuid().ToStringWithoutBraces();
            }
            else if (this.Observables.ContainsKey(observable.HeartbeatName))
            {
                throw new ArgumentException(
                    string.Format(Resources.Exception_KeyAlreadyExists, observable.HeartbeatName));
            }

            return this.Observables.TryAdd(observable.HeartbeatName, observable);
        }

        /// <summary>
        /// Call back when the observable check has failed.
        /// </summary>
        /// <param name="observable">The observable.</param>
        public void Fail(IHeartbeatObservable observable, HeartbeatStatus state = HeartbeatStatus.Broken)
        {
            Guard.ArgumentNotNull(observable, nameof(observable));

            lock (this._syncObject)
            {
                observable.HeartbeatState = state;

                this.OnHeartbeatFailed(observable, state);
            }
        }

        /// <summary>
        /// Call back all observables as failed.
        /// </summary>
        public void FailAll(HeartbeatStatus state = HeartbeatStatus.Broken)
        {
            lock (this._syncObject)
            {
                this.Observables.ForEach(o => this.Fail(o.Value, state));
            }
        }

        /// <summary>Removes the specified observable.</summary>
        /// <param name="observable">The observable.</param>
        /// <returns></returns>
        public bool Remove(IHeartbeatObservable observable)
        {
            return this.Observables.TryRemove(observable.HeartbeatName, out IHeartbeatObservable o);
        }

        /// <summary>Starts the observing the observables.</summary>
        public void StartObserving()
        {
            _logger.Debug("Starting the heartbeat observer [interval={0} ms]", this.Interval);
            this.IsObserving = true;

            this.ContinueObserving();
        }

        /// <summary>Starts the observing the observables.</summary>
        /// <param name="interval">The interval.</param>
        public void StartObserving(TimeSpan interval)
        {
            _logger.Debug("Starting the heartbeat observer [new interval={0} ms]", interval);

            if (this._heartbeatTimer == null)
            {
                return;
            }

            lock (this._syncObject)
            {
                this.Interval    = Math.Max(Timeout.Infinite, (int)interval.TotalMilliseconds);
                this.IsObserving = true;

                this._heartbeatTimer.Change(this.Interval, Timeout.Infinite);
            }
        }

        /// <summary>Starts the observing the observables.</summary>
        /// <param name="interval">The interval.</param>
        public void StartObserving(int interval)
        {
            _logger.Debug("Starting the heartbeat observer [new interval={0} ms]", interval);

            if (this._heartbeatTimer == null)
            {
                return;
            }

            lock (this._syncObject)
            {
                this.Interval    = interval;
                this.IsObserving = true;

                this._heartbeatTimer.Change(this.Interval, Timeout.Infinite);
            }
        }

        /// <summary>Stops the observing.</summary>
        public void Stop()
        {
            _logger.Debug("Stopping the heartbeat observer");

            if (this._heartbeatTimer == null)
            {
                return;
            }

            lock (this._syncObject)
            {
                this.IsObserving = false;
                // Stop observing
                this._heartbeatTimer.Change(Timeout.Infinite, Timeout.Infinite);
            }
        }

        // --- DISPOSABLE ---

        /// <summary>
        /// Dispose this instance.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes, it must be overridden to handle this properly.
        /// </summary>
        /// <param name="isDisposing">
        /// If true it is called by the Dispose() method for deterministic disposal
        /// otherwise it is called by the destructor.</param>
        protected virtual void Dispose(bool isDisposing)
        {
            if (this._isDisposed)
            {
                return;
            }

            if (isDisposing)
            {
                this._heartbeatTimer.Dispose();
            }

            this._isDisposed = true;
        }

        // --- CONSTRUCTORS ---

        /// <summary>Initializes a new instance of the <see cref="HeartbeatObserver"/> class.</summary>
        /// <remarks>
        /// Using the default observing interval of <b>10 seconds</b>.
        /// </remarks>
        public HeartbeatObserver()
            : this(DefaultInterval)
        {
        }

        /// <summary>Initializes a new instance of the <see cref="HeartbeatObserver"/> class.</summary>
        /// <param name="milliseconds">The observing interval in milliseconds.</param>
        public HeartbeatObserver(int milliseconds)
        {
            this.Interval    = milliseconds;
            this.Observables = new ConcurrentDictionary<string, IHeartbeatObservable>();

            this._heartbeatTimer = new Timer(this.TimerCallback, null, Timeout.Infinite, Timeout.Infinite);
        }

        /// <summary>Initializes a new instance of the <see cref="HeartbeatObserver"/> class.</summary>
        /// <param name="span">The span.</param>
        public HeartbeatObserver(TimeSpan span)
            : this(Math.Max(Timeout.Infinite, (int)span.TotalMilliseconds))
        {
        }

        // --- METHODS (TIMER CALLBACK) ---

        /// <summary>Timers the callback.</summary>
        /// <param name="state">The state.</param>
        private async void TimerCallback(object state)
        {
            _logger.Debug("Heartbeat observer [observables={0}|interval={1} ms]", this.Count, this.Interval);

            try
            {
                if (!this.Observables.Any())
                {
                    return;
                }

                await this.CheckAllObservables();
            }
            catch (Exception err)
            {
                _logger.Error(err, Resources.Error_FailedOnTimerCallback);
            }
            finally
            {
                this.ContinueObserving();
            }
        }

        /// <summary>Checks all observables.</summary>
        private async Task CheckAllObservables()
        {
            try
            {
                var observables = this.Observables.Values
                    .ToArray()
                    .Where(o => o.HeartbeatState != HeartbeatStatus.Broken);

                foreach (IHeartbeatObservable o in observables)
                {
                    HeartbeatStatus status = await CheckObservableAsync(o);

                    switch (status)
                    {
                    case HeartbeatStatus.IsAlive:
                    case HeartbeatStatus.Pending:
                        this.OnHeartbeatSucceeded(o, status);
                        break;
                    default:
                        this.OnHeartbeatFailed(o, status);
                        break;
                    }
                }
            }
            catch (Exception err)
            {
                _logger.Error(err, Resources.Error_FailedCheckingRemoteServices);
            }
        }

        /// <summary>Checks the observable asynchronously.</summary>
        /// <param name="observable">The observable.</param>
        /// <returns></returns>
        private static async Task<HeartbeatStatus> CheckObservableAsync(IHeartbeatObservable observable)
        {
            try
            {
                return await Task<HeartbeatStatus>.Factory.StartNew(() =>
                {
                    try
                    {
                        // check the heartbeat timestamp to know
                        // whether the retry count has to be 
                        // increased or reset
                        DateTime checkingTimestamp = DateTime.Now;

                        if (checkingTimestamp > observable.HeartbeatTimestamp +
                                TimeSpan.FromMilliseconds(observable.HeartbeatWaitRetry))
                        {
                            _logger.Debug("Heartbeat observable: 1st challenge for '{0}'", 
                                observable.HeartbeatName);

                            // first challenge
                            observable.HeartbeatTimestamp = checkingTimestamp;
                        }
                        else
                        {
                            _logger.Debug("Heartbeat observable: 2nd challenge for '{0}'",
                                observable.HeartbeatName);

                            // second challenge              
                            observable.HeartbeatRetryCount += 1;
                            // no pending within 30 seconds
                            return (observable.HeartbeatState = checkingTimestamp - 
                                observable.HeartbeatTimestamp < TimeSpan.FromSeconds(30) ? 
                                HeartbeatStatus.Pending : HeartbeatStatus.Timeout);
                        }

                        // retries
                        if (observable.IsAlive())
                        {
                            observable.HeartbeatRetryCount = 0;
                            observable.HeartbeatTimestamp = DateTime.MinValue;
                            // go back to immediately
                            return (observable.HeartbeatState = HeartbeatStatus.IsAlive);
                        }

                        observable.HeartbeatRetryCount += 1;
                        // still pending
                        return (observable.HeartbeatState =
                            observable.HeartbeatRetryCount < observable.HeartbeatRetryLimit ? 
                            HeartbeatStatus.Pending : HeartbeatStatus.Broken);
                    }
                    catch (System.ServiceModel.CommunicationException)
                    {
                        return HeartbeatStatus.Broken;
                    }
                    catch (TimeoutException)
                    {
                        return HeartbeatStatus.Timeout;
                    }
                    catch (Exception err)
                    {
                        _logger.Warn(err, Resources.Error_FailedCheckingObservable, "awaited");

                        return HeartbeatStatus.Broken;
                    }
                });
            }
            catch (Exception err)
            {
                _logger.Warn(err, Resources.Error_FailedCheckingObservable, "outer");
                return HeartbeatStatus.Broken;
            }
        }
        
        /// <summary>Continues the observing.</summary>
        private void ContinueObserving()
        {
            _logger.Debug("Continue the heartbeat observer [interval={0} ms]", this.Interval);

            if (this._heartbeatTimer == null || !this.IsObserving)
            {
                return;
            }

            lock (this._syncObject)
            {
                try
                {
                    this._heartbeatTimer.Change(this.Interval, Timeout.Infinite);
                }
                catch (ObjectDisposedException)
                {
                    // the observer has been disposed meanwhile
                }
            }
        }
    }
}
