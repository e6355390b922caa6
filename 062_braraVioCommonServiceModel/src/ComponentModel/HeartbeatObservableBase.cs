using System;

namespace braraVio.Common.ServiceModel.ComponentModel
{
    /// <summary>Class that defines observable service method.</summary>
    public abstract class HeartbeatObservableBase: IHeartbeatObservable
    {
        private HeartbeatStatus _heartbeatState;

        // --- EVENTS ---

        private event EventHandler<HeartbeatObservableEventArgs> _heartbeatStateChanged;

        /// <summary>Occurs when [heartbeat state changed].</summary>
        public event EventHandler<HeartbeatObservableEventArgs> HeartbeatStateChanged
        {
            add     { _heartbeatStateChanged += value; }
            remove  { _heartbeatStateChanged -= value; }
        }

        /// <summary>Called when the heartbeat [state changed].</summary>
        /// <param name="state">The state.</param>
        protected virtual void OnHeartbeatStateChanged(HeartbeatStatus state)
        {
            this._heartbeatStateChanged?.Invoke(this,
                new HeartbeatObservableEventArgs { State = state });
        }

        private event EventHandler<HeartbeatObservableEventArgs> _heartbeatFailed;

        /// <summary>Occurs when [heartbeat failed].</summary>
        public event EventHandler<HeartbeatObservableEventArgs> HeartbeatFailed
        {
            add     { _heartbeatFailed += value; }
            remove  { _heartbeatFailed -= value; }
        }

        /// <summary>Called when the heartbeat [failed].</summary>
        /// <param name="state">The state.</param>
        protected virtual void OnHeartbeatFailed(HeartbeatStatus state = HeartbeatStatus.Broken)
        {
            this._heartbeatFailed?.Invoke(this,
                new HeartbeatObservableEventArgs { State = state});
        }

        // --- PROPERTIES ---

        /// <summary>Heartbeat observable human readable name.</summary>
        public virtual string HeartbeatName { get; set; }

        /// <summary>
        /// Gets or sets the heartbeat retry count.
        /// </summary>
        /// <value>The heartbeat retry count.</value>
        public int HeartbeatRetryCount { get; set; }

        /// <summary>
        /// Gets or sets the heartbeat retry limit.
        /// </summary>
        /// <value>The heartbeat retry limit.</value>
        public int HeartbeatRetryLimit { get; set; }

        /// <summary>
        /// Gets or sets the heartbeat status.
        /// </summary>
        /// <value>The heartbeat status.</value>
        public HeartbeatStatus HeartbeatState
        {
            get { return this._heartbeatState; }
            set
            {
                if (this._heartbeatState == value)
                {
                    return;
                }
                else
                {
                    this.OnHeartbeatStateChanged(this._heartbeatState = value);
                }

                if (this._heartbeatState == HeartbeatStatus.Broken)
                {
                    this.OnHeartbeatFailed(HeartbeatStatus.Broken);
                }
            }
        }

        /// <summary>
        /// Gets or sets the heartbeat timestamp.
        /// </summary>
        /// <value>The timestamp.</value>
        public DateTime HeartbeatTimestamp { get; set; }

        /// <summary>
        /// Gets or sets the heartbeat wait retry interval.
        /// </summary>
        /// <value>The heartbeat wait retry.</value>
        public int HeartbeatWaitRetry { get; set; }

        /// <summary>Initializes a new instance of the <see cref="HeartbeatObservableBase"/> class.</summary>
        protected HeartbeatObservableBase()
        {
            this.HeartbeatState       = HeartbeatStatus.Unknown;
            this.HeartbeatTimestamp   = DateTime.MinValue;
        }

        /// <summary>Determines whether this instance is alive.</summary>
        /// <returns>
        ///   <c>true</c> if this instance is alive; otherwise, <c>false</c>.
        /// </returns>
        public abstract bool IsAlive();
    }
}
