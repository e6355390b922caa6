/*
 * Keeps a set of named heartbeat observables and polls them on a one-shot timer that re-arms
 * itself after each pass, raising HeartbeatSucceeded or HeartbeatFailed for each observable
 * checked. StartObserving arms the timer; TimerCallback awaits CheckAllObservables, which probes
 * each observable not in the Broken state through CheckObservableAsync, then calls
 * ContinueObserving, which re-arms only while IsObserving is true. Each check updates the
 * observable's own timestamp, retry count and state. Stop, Dispose, Fail and FailAll act from
 * outside the cycle, and timer changes are made under the shared lock.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.ServiceModel.ComponentModel;
using log4net;


namespace braraVio.ServiceModel
{
	/// <summary />
	public class HeartbeatObserver : IHeartbeatObserver, IDisposable
	{
		private static readonly ILog _logger = typeof(HeartbeatObserver).Logger();

		/// <summary />
		public const int DefaultInterval = 10000;

		private bool _isDisposed;
		private readonly object _syncObject = new object();
		/// <summary>
		/// Created with an infinite due time and period, so it never fires until started. Every
		/// Change passes an infinite period, so each arming fires once and the next tick is
		/// scheduled from the end of a pass rather than at a fixed rate.
		/// </summary>
		private readonly Timer _heartbeatTimer;

		private event EventHandler<HeartbeatEventArgs> _heartbeatFailed;

		/// <summary />
		public event EventHandler<HeartbeatEventArgs> HeartbeatFailed
		{
			add
			{
				_heartbeatFailed += value;
			}
			remove
			{
				_heartbeatFailed -= value;
			}
		}

		/// <summary />
		protected virtual void OnHeartbeatFailed(IHeartbeatObservable observable, HeartbeatStatus status)
		{
			EventHandler<HeartbeatEventArgs> handler = _heartbeatFailed;
			if (handler != null)
			{
				handler(this, new HeartbeatEventArgs(observable, status));
			}
		}

		private event EventHandler<HeartbeatEventArgs> _heartbeatSucceeded;

		/// <summary />
		public event EventHandler<HeartbeatEventArgs> HeartbeatSucceeded
		{
			add
			{
				_heartbeatSucceeded += value;
			}
			remove
			{
				_heartbeatSucceeded -= value;
			}
		}

		/// <summary />
		protected virtual void OnHeartbeatSucceeded(IHeartbeatObservable observable, HeartbeatStatus status)
		{
			EventHandler<HeartbeatEventArgs> handler = _heartbeatSucceeded;
			if (handler != null)
			{
				handler(this, new HeartbeatEventArgs(observable, status));
			}
		}

		/// <summary />
		public int Count
		{
			get
			{
				return Observables.Count;
			}
		}

		/// <summary />
		public int Interval
		{
			get;
			set;
		}

		/// <summary />
		public bool IsObserving
		{
			get;
			private set;
		}

		/// <summary />
		public IEnumerable<string> Keys
		{
			get
			{
				return Observables.Keys;
			}
		}

		/// <summary />
		protected ConcurrentDictionary<string, IHeartbeatObservable> Observables
		{
			get;
			private set;
		}

		/// <summary />
		public HeartbeatObserver()
			: this(DefaultInterval)
		{ }

		/// <summary />
		public HeartbeatObserver(int milliseconds)
		{
			Interval = milliseconds;
			Observables = new ConcurrentDictionary<string, IHeartbeatObservable>();
			_heartbeatTimer = new Timer(TimerCallback, null, Timeout.Infinite, Timeout.Infinite);
		}

		/// <summary />
		public HeartbeatObserver(TimeSpan span)
			: this((int)span.TotalMilliseconds)
		{ }

		/// <summary />
		public bool Add(IHeartbeatObservable observable)
		{
			Guard.ArgumentNotNull(observable, "observable");

			// A null or empty name is replaced by a generated GUID string written back onto the
			// observable, so Remove can find it later. A duplicate non-empty name throws instead
			// of returning false.
			if (String.IsNullOrEmpty(observable.HeartbeatName))
			{
				observable.HeartbeatName = Guid.NewGuid().ToStringWithoutBraces();
			}
			else if (Observables.ContainsKey(observable.HeartbeatName))
			{
				throw new ArgumentException(String.Format("Key '{0}' already exists!", observable.HeartbeatName));
			}

			return Observables.TryAdd(observable.HeartbeatName, observable);
		}

		/// <summary />
		public void Fail(IHeartbeatObservable observable, HeartbeatStatus state = HeartbeatStatus.Broken) {
			Guard.ArgumentNotNull(observable, "observable");

			lock (_syncObject)
			{
				observable.HeartbeatState = state;
				OnHeartbeatFailed(observable, state);
			}
		}

		/// <summary />
		public void FailAll(HeartbeatStatus state = HeartbeatStatus.Broken)
		{
			lock (_syncObject)
			{
				// Fail takes the same lock again, which works because Monitor locks are reentrant
				// on one thread; event handlers run while the lock is held.
				Observables.ForEach(o => Fail(o.Value, state));
			}
		}

		/// <summary />
		public bool Remove(IHeartbeatObservable observable)
		{
			IHeartbeatObservable removed;
			// Looks up by the observable's current HeartbeatName, so if the name changed after
			// Add, nothing is removed and false is returned.
			return Observables.TryRemove(observable.HeartbeatName, out removed);
		}

		/// <summary />
		public void StartObserving()
		{
			_logger.Debug("Starting the heartbeat observer [interval={0} ms]", Interval);

			// Must be set before ContinueObserving, which returns without arming the timer when
			// IsObserving is false.
			IsObserving = true;
			ContinueObserving();
		}

		/// <summary />
		public void StartObserving(TimeSpan interval)
		{
			_logger.Debug("Starting the heartbeat observer [new interval={0} ms]", interval);

			if (_heartbeatTimer == null)
			{
				return;
			}

			lock (_syncObject)
			{
				// The cast truncates fractional milliseconds, so a span of 1.5004 s gives an
				// Interval of 1500.
				Interval = (int)interval.TotalMilliseconds;

				IsObserving = true;
				_heartbeatTimer.Change(Interval, Timeout.Infinite);
			}
		}

		/// <summary />
		public void StartObserving(int interval)
		{
			_logger.Debug("Starting the heartbeat observer [new interval={0} ms]", interval);

			if (_heartbeatTimer == null)
			{
				return;
			}

			lock (_syncObject)
			{
				Interval = interval;

				IsObserving = true;
				_heartbeatTimer.Change(Interval, Timeout.Infinite);
			}
		}

		/// <summary />
		public void Stop()
		{
			_logger.Debug("Stopping the heartbeat observer");

			if (_heartbeatTimer == null)
			{
				return;
			}

			lock (_syncObject)
			{
				IsObserving = false;
				// A pass already running still finishes; its ContinueObserving then sees
				// IsObserving false and does not re-arm.
				_heartbeatTimer.Change(Timeout.Infinite, Timeout.Infinite);
			}
		}

		/// <summary />
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary />
		protected virtual void Dispose(bool isDisposing)
		{
			if (_isDisposed)
			{
				return;
			}

			if (isDisposing)
			{
				_heartbeatTimer.Dispose();
			}

			_isDisposed = true;
		}

		/// <summary>
		/// Exceptions are caught here because nothing awaits this async void method. The finally
		/// re-arms the timer even when there are no observables or the check threw, so polling
		/// continues.
		/// </summary>
		private async void TimerCallback(object state)
		{
			_logger.Debug("Heartbeat observer [observables={0}|interval={1} ms]", Count, Interval);

			try
			{
				// Guard
				if (!Observables.Any())
				{
					return;
				}

				await CheckAllObservables();
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED in timercallback!");
			}
			finally
			{
				ContinueObserving();
			}
		}

		private async Task CheckAllObservables() {
			try
			{
				// ToArray takes a snapshot, so adds and removes during the awaited loop do not
				// affect this pass. Observables are checked one at a time, and any in the Broken
				// state are skipped until their state is set to something else.
				foreach (var observable in Observables.Values.ToArray().Where(o => o.HeartbeatState != HeartbeatStatus.Broken)) {
					var status = await CheckObservableAsync(observable);
					// Green and Pending count as success; every other status raises
					// HeartbeatFailed.
					switch (status) {
						case HeartbeatStatus.Green:
						case HeartbeatStatus.Pending:
							OnHeartbeatSucceeded(observable, status);
							break;
						default:
							OnHeartbeatFailed(observable, status);
							break;
					}
				}
			}
			catch (Exception ex) {
				_logger.Error(ex, "FAILED checking one or more remote services!");
			}
		}

		private static async Task<HeartbeatStatus> CheckObservableAsync(IHeartbeatObservable observable) {
			try {
				return await Task<HeartbeatStatus>.Factory.StartNew(() => {
					try {
						var now = DateTime.Now;
						bool available;

						// A real probe happens only once HeartbeatWaitRetry milliseconds have
						// passed since the last probe. For example, with a timestamp of 12:00:00
						// and a wait of 5000, a pass at 12:00:03 takes the else branch. A success
						// resets the timestamp to DateTime.MinValue, so the next pass probes at
						// once.
						if (now > observable.HeartbeatTimestamp + TimeSpan.FromMilliseconds(observable.HeartbeatWaitRetry)) {
							_logger.Debug("Heartbeat observable: 1st challenge for '{0}'", observable.HeartbeatName);

							observable.HeartbeatTimestamp = now;
							available = observable.IsAlive();
						}
						else {
							_logger.Debug("Heartbeat observable: 2nd challenge for '{0}'", observable.HeartbeatName);

							observable.HeartbeatRetryCount += 1;
							// No IsAlive call is made inside the wait window, but the retry count
							// still grows. With the last probe at 12:00:00, a pass at 12:00:03
							// gives Pending, and one at 12:00:40 gives Yellow.
							return observable.HeartbeatState = (now - observable.HeartbeatTimestamp) < TimeSpan.FromSeconds(30)
								? HeartbeatStatus.Pending
								: HeartbeatStatus.Yellow;
						}

						if (available) {
							observable.HeartbeatRetryCount = 0;
							observable.HeartbeatTimestamp = DateTime.MinValue;
							return observable.HeartbeatState = HeartbeatStatus.Green;
						}

						observable.HeartbeatRetryCount += 1;
						// The count includes increments made while waiting. With a limit of 3,
						// counts of 1 and 2 give Pending and a count of 3 gives Red.
						return observable.HeartbeatState = observable.HeartbeatRetryCount < observable.HeartbeatRetryLimit 
							? HeartbeatStatus.Pending 
							: HeartbeatStatus.Red;
					}
					catch (CommunicationException) {
						return HeartbeatStatus.Broken;
					}
					catch (TimeoutException) {
						return HeartbeatStatus.Timeout;
					}
					catch (Exception ex) {
						_logger.Warn(ex, "FAILED (awaited) checking an observable!");

						return HeartbeatStatus.Broken;
					}
				});
			}
			catch (Exception ex) {
				// Covers failures in starting or awaiting the task itself rather than in the
				// probe.
				_logger.Warn(ex, "FAILED (outer) checking the observable!");

				return HeartbeatStatus.Broken;
			}
		}

		private void ContinueObserving()
		{
			_logger.Debug("Continue the heartbeat observer [interval={0} ms]", Interval);

			if (_heartbeatTimer == null || !IsObserving)
			{
				return;
			}

			lock (_syncObject)
			{
				try
				{
					// Due time is Interval with no period, which re-arms the timer for a single
					// tick.
					_heartbeatTimer.Change(Interval, Timeout.Infinite);
				}
				catch (ObjectDisposedException)
				{
					// the observer has been disposed meanwhile
				}
			}
		}
	}
}
