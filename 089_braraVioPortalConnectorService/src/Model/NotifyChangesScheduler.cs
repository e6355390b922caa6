/*
 * Keeps a list of callback subscribers and pushes the names of changed properties to them.
 * RegisterForNotifications ignores null and duplicate callbacks. NotifyPropertyChanged copies the
 * list under lock and calls each subscriber whose channel is Opened, one after another.
 * Subscribers whose call throws, or that turn out to be disposed, are collected and removed from
 * the list at the end. It is async void, so callers cannot await it or catch its errors.
 */
using braraVio.Common.Diagnostics;
using braraVio.PortalConnector.Contracts;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ServiceModel;
using System.Threading.Tasks;

namespace braraVio.PortalConnector.Service.Model
{
    public class NotifyChangesScheduler
    {
        private readonly IList<IInteractionServiceCallback> _callbackSubsriber = new List<IInteractionServiceCallback>();

        public void RegisterForNotifications(IInteractionServiceCallback callback)
        {
            lock (_callbackSubsriber)
            {
                if (callback == null || _callbackSubsriber.Contains(callback))
                {
                    return;
                }

                _callbackSubsriber.Add(callback);
            }
        }

        public async void NotifyPropertyChanged(string property)
        {
            using (var faultedChannels = new BlockingCollection<IInteractionServiceCallback>())
            {
                List<IInteractionServiceCallback> subscribers;
                lock (_callbackSubsriber)
                {
                    // Working on a copy keeps the lock free during remote calls, so registration
                    // can go on while a notification is running.
                    subscribers = new List<IInteractionServiceCallback>(_callbackSubsriber);
                }

                foreach (var callback in subscribers)
                {
                    var callme = callback;

                    try
                    {
                        var channel = callme as ICommunicationObject;
                        // Callbacks that are not communication objects, or whose channel is not
                        // Opened, are skipped but stay registered.
                        if (channel != null && channel.State == CommunicationState.Opened)
                        {
                            // Awaiting each task means subscribers are notified in order, never at
                            // the same time.
                            await Task.Factory.StartNew(() =>
                            {
                                try
                                {
                                    callme.PropertyChanged(property);
                                }
                                catch
                                {
                                    // Any exception from the call marks that subscriber for
                                    // removal.
                                    faultedChannels.Add(callme);
                                }
                            });
                        }
                    }
                    catch (ObjectDisposedException)
                    {
                        faultedChannels.Add(callme);
                    }
                }

                lock (_callbackSubsriber)
                {
                    foreach (var o in faultedChannels)
                    {
                        _callbackSubsriber.Remove(o);
                    }
                }
            }
        }
    }
}
