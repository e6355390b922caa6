using System;

namespace braraVio.Common.ServiceModel.ComponentModel
{
    /// <summary>Service availability event arguments</summary>
    public class HeartbeatObservableEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the state.
        /// </summary>
        /// <value>The state.</value>
        public HeartbeatStatus State { get; set; }
    }
}
