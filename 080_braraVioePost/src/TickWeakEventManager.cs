/*
 * A WeakEventManager for DispatcherTimer.Tick. Listeners register through AddHandler and
 * RemoveHandler. The base class subscribes to the timer via StartListening and unsubscribes via
 * StopListening, and on each tick DeliverEvent calls every registered listener's ReceiveWeakEvent.
 * Listeners are held weakly, so a running timer does not keep them alive.
 */
using System;
using System.Windows;
using System.Windows.Threading;

namespace braraVio.ePost;

public sealed class TickWeakEventManager : WeakEventManager
{		
    public void OnTick(object sender, EventArgs e)
    {
        DeliverEvent(sender, e);
    }

    public static void AddHandler(DispatcherTimer source, IWeakEventListener handler)
    {
        if (source == null) throw new ArgumentNullException("source");
        if (handler == null) throw new ArgumentNullException("handler");

        CurrentManager.ProtectedAddListener(source, handler);
    }
    
    public static void RemoveHandler(DispatcherTimer source, IWeakEventListener handler)
    {
        if (source == null) throw new ArgumentNullException("source");
        if (handler == null) throw new ArgumentNullException("handler");

        CurrentManager.ProtectedRemoveListener(source, handler);
    }
    

    #region Private code

    /// <summary>
    /// Lazily creates the manager on first use and stores it with SetCurrentManager, so later calls
    /// that reach GetCurrentManager reuse the same instance.
    /// </summary>
    private static TickWeakEventManager CurrentManager
    {
        get
        {
            Type managerType = typeof(TickWeakEventManager);

            // using the protected static GetCurrentManager
            var manager = (TickWeakEventManager)GetCurrentManager(managerType);

            // If the value is null (meaning no one has set it to something else),
            // then create a new instance.
            if (manager == null)
            {
                manager = new TickWeakEventManager();
                SetCurrentManager(managerType, manager);
            }

            return manager;
        }
    }

                
    /// <summary>
    /// The base class calls this when a timer gains its first listener and StopListening when it
    /// loses its last, so each timer has one strong Tick subscription, held by this manager.
    /// </summary>
    protected override void StartListening(object source)
    {
        var t = (DispatcherTimer) source;
        t.Tick += OnTick;
    }

    protected override void StopListening(object source)
    {
        var t = (DispatcherTimer)source;
        t.Tick -= OnTick;
    }

    #endregion
}
