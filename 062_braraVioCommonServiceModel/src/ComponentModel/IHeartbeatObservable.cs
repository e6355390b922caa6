using System;

namespace braraVio.Common.ServiceModel.ComponentModel
{
    /// <summary>Interface that defines observable service method.</summary>
    public interface IHeartbeatObservable
    {
        // --- EVENTS ---

        /// <summary>Occurs when [heartbeat state changed].</summary>
        event EventHandler<HeartbeatObservableEventArgs> HeartbeatStateChanged;

        /// <summary>Occurs when [heartbeat failed].</summary>
        event EventHandler<HeartbeatObservableEventArgs> HeartbeatFailed;

        // --- PROPERTIES ---

        /// <summary>Gets or sets the heartbeat key.</summary>
        /// <value>The heartbeat key.</value>
        string HeartbeatName { get; set; }

        /// <summary>Gets or sets the retry count of the last timestamp.</summary>
        /// <value>The heartbeat retry count.</value>
        int HeartbeatRetryCount { get; set; }

        /// <summary>Gets or sets the retry maximum count.</summary>
        /// <value>The heartbeat retry limit.</value>
        int HeartbeatRetryLimit { get; set; }

        /// <summary>Gets or sets the state.</summary>
        /// <value>The state.</value>
        HeartbeatStatus HeartbeatState { get; set; }

        /// <summary>Gets or sets the timestamp.</summary>
        /// <value>The timestamp.</value>
        DateTime HeartbeatTimestamp { get; set; }

        /// <summary>
        /// Gets or sets the heartbeat wait retry interval.
        /// </summary>
        /// <value>The heartbeat wait retry.</value>
        int HeartbeatWaitRetry { get; set; }

        // --- METHODS (PUBLIC) ---

        /// <summary>Determines whether this instance is alive.</summary>
        /// <returns>
        ///   <c>true</c> if this instance is alive; otherwise, <c>false</c>.
        /// </returns>
        bool IsAlive();
    }
}
