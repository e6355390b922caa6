using System;
using System.Collections.Generic;

namespace braraVio.Common.ServiceModel.ComponentModel
{
    /// <summary>
    /// Heartbeat observer to track connections and call back in case of break/timeout.
    /// </summary>
    public interface IHeartbeatObserver: IDisposable
    {
        /// <summary>Occurs when [heartbeat failed].</summary>
        event EventHandler<HeartbeatEventArgs> HeartbeatFailed;

        /// <summary>Occurs when [heartbeat succeeded].</summary>
        event EventHandler<HeartbeatEventArgs> HeartbeatSucceeded;

        /// <summary>Gets the number of registered observables.</summary>
        /// <value>The count.</value>
        int Count { get; }

        /// <summary>Gets or sets the observing interval.</summary>
        /// <value>The interval.</value>
        int Interval { get; set; }

        /// <summary>Gets the observable keys.</summary>
        IEnumerable<string> Keys { get; }

        /// <summary>Adds the specified observable.</summary>
        /// <param name="observable">The observable.</param>
        /// <returns></returns>
        bool Add(IHeartbeatObservable observable);

        /// <summary>
        /// Call back when the observable check has failed.
        /// </summary>
        /// <param name="observable">The observable.</param>
        void Fail(IHeartbeatObservable observable, 
            HeartbeatStatus state = HeartbeatStatus.Broken);

        /// <summary>
        /// Call back all observables as failed.
        /// </summary>
        void FailAll(HeartbeatStatus state = HeartbeatStatus.Broken);

        /// <summary>Removes the specified observable.</summary>
        /// <param name="observable">The observable.</param>
        /// <returns></returns>
        bool Remove(IHeartbeatObservable observable);

        /// <summary>Starts the observing the observables.</summary>
        void StartObserving();

        /// <summary>Starts the observing the observables.</summary>
        /// <param name="interval">The interval.</param>
        void StartObserving(TimeSpan interval);

        /// <summary>Starts the observing the observables.</summary>
        /// <param name="interval">The interval.</param>
        void StartObserving(int interval);

        /// <summary>Stops the observing.</summary>
        void Stop();
    }
}
