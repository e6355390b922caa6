/*
 * Declares the contract for a disposable component that holds a set of heartbeat observables,
 * exposes their string keys, observes them at a given interval and reports each outcome through
 * failure and success events that carry the observable and its status.
 */
using System;
using System.Collections.Generic;

namespace braraVio.ServiceModel.ComponentModel
{
    public class HeartbeatEventArgs : EventArgs
    {
        public IHeartbeatObservable Observable { get; private set; }

        public HeartbeatStatus Status { get; private set; }

        public HeartbeatEventArgs(IHeartbeatObservable observable, HeartbeatStatus status)
        {
            Observable = observable;
            Status = status;
        }
    }

    public interface IHeartbeatObserver : IDisposable
    {
        event EventHandler<HeartbeatEventArgs> HeartbeatFailed;

        event EventHandler<HeartbeatEventArgs> HeartbeatSucceeded;

        int Count { get; }

        int Interval { get; set; }

        IEnumerable<string> Keys { get; }

        bool Add(IHeartbeatObservable observable);

        /// <summary>
        /// Both failure methods default to Broken, matching
        /// HeartbeatObservableBase.OnHeartbeatFailed.
        /// </summary>
        void Fail(IHeartbeatObservable observable, HeartbeatStatus state = HeartbeatStatus.Broken);

        void FailAll(HeartbeatStatus state = HeartbeatStatus.Broken);

        bool Remove(IHeartbeatObservable observable);

        void StartObserving();

        void StartObserving(TimeSpan interval);

        void StartObserving(int interval);

        void Stop();
    }
}
