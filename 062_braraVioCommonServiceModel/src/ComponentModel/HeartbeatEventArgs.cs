using System;

namespace braraVio.Common.ServiceModel.ComponentModel
{
    /// <summary>Event arguments for the heartbeat event.</summary>
    public class HeartbeatEventArgs: EventArgs
    {
        // --- PROPERTIES ---

        /// <summary>Gets the observable.</summary>
        /// <value>The observable.</value>
        public IHeartbeatObservable Observable { get; private set; }

        /// <summary>Gets the status.</summary>
        /// <value>The status.</value>
        public HeartbeatStatus Status { get; private set; }

        /// <summary>Initializes a new instance of the <see cref="HeartbeatEventArgs"/> class.</summary>
        /// <param name="observable">The observable.</param>
        /// <param name="status">The status.</param>
        public HeartbeatEventArgs(IHeartbeatObservable observable, HeartbeatStatus status)
        {
            this.Observable = observable;
            this.Status     = status;
        }
    }
}
