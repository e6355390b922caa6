/*
 * Provides a base for objects whose liveness is checked from outside: subclasses implement
 * IsAlive, and whoever drives them writes the state, retry counters and timestamp. Setting
 * HeartbeatState raises HeartbeatStateChanged only on an actual change, then also raises
 * HeartbeatFailed when the new state is Broken, so subscribers see the change before the failure.
 * Derived classes raise both events only through the protected On methods.
 */
using System;
using braraVio.Common.Diagnostics;
using log4net;

namespace braraVio.ServiceModel.ComponentModel
{
    public enum HeartbeatStatus
    {
        Unknown = -1,
        IsAlive = 0,
        Broken = 1,
        Timeout = 2,
        Pending = 3,
        /// <summary>
        /// Green, Yellow and Red share the underlying values of IsAlive, Timeout and Broken, so
        /// they compare equal, and ToString of such a value may return either name.
        /// </summary>
        Green = IsAlive,
        Yellow = Timeout,
        Red = Broken
    }
    
    public interface IHeartbeatObservable
    {
        event EventHandler<HeartbeatObservableEventArgs> HeartbeatStateChanged;

        event EventHandler<HeartbeatObservableEventArgs> HeartbeatFailed;

        string HeartbeatName { get; set; }

        int HeartbeatRetryCount { get; set; }

        int HeartbeatRetryLimit { get; set; }

        HeartbeatStatus HeartbeatState { get; set; }

        DateTime HeartbeatTimestamp { get; set; }

        int HeartbeatWaitRetry { get; set; }

        bool IsAlive();
    }

    public class HeartbeatObservableEventArgs : EventArgs
    {
        public HeartbeatStatus State { get; set; }
    }

    public abstract class HeartbeatObservableBase : IHeartbeatObservable
    {
        private HeartbeatStatus _heartbeatState;
        
        private event EventHandler<HeartbeatObservableEventArgs> _heartbeatStateChanged;

        public event EventHandler<HeartbeatObservableEventArgs> HeartbeatStateChanged
        {
            add
            {
                _heartbeatStateChanged += value;
            }

            remove
            {
                _heartbeatStateChanged -= value;
            }
        }

        protected virtual void OnHeartbeatStateChanged(HeartbeatStatus state)
        {
            // Copying the delegate to a local before the null check keeps a handler removed
            // between the check and the call from causing a null invocation.
            var ev = _heartbeatStateChanged;
            if (ev != null)
            {
                ev(this, new HeartbeatObservableEventArgs { State = state });
            }
        }

        private event EventHandler<HeartbeatObservableEventArgs> _heartbeatFailed;

        public event EventHandler<HeartbeatObservableEventArgs> HeartbeatFailed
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
        
        /// <summary>
        /// Defaults to Broken, which is the state the HeartbeatState setter reports when it calls
        /// this without an argument.
        /// </summary>
        protected virtual void OnHeartbeatFailed(HeartbeatStatus state = HeartbeatStatus.Broken)
        {
            var ev = _heartbeatFailed;
            if (ev != null)
            {
                ev(this, new HeartbeatObservableEventArgs { State = state });
            }
        }

        public virtual string HeartbeatName { get; set; }

        public int HeartbeatRetryCount { get; set; }

        public int HeartbeatRetryLimit { get; set; }

        public HeartbeatStatus HeartbeatState
        {
            get
            {
                return _heartbeatState;
            }

            set
            {
                if (_heartbeatState != value)
                {
                    // The field is assigned first, so the Broken check below reads the new value.
                    OnHeartbeatStateChanged(_heartbeatState = value);

                    if (_heartbeatState == HeartbeatStatus.Broken)
                    {
                        OnHeartbeatFailed();
                    }
                }
            }
        }

        public DateTime HeartbeatTimestamp { get; set; }

        public int HeartbeatWaitRetry { get; set; }

        protected HeartbeatObservableBase()
        {
            // The field starts at its default of 0, which is IsAlive, so this counts as a change
            // and calls the virtual OnHeartbeatStateChanged; no handler can be attached yet, but
            // an override runs before the derived constructor body.
            HeartbeatState = HeartbeatStatus.Unknown;
            HeartbeatTimestamp = DateTime.MinValue;
        }

        public abstract bool IsAlive();
    }
}
