/*
 * Lets listeners receive DispatcherTimer.Tick through a WPF WeakEventManager, so the timer does
 * not hold listeners alive. AddHandler and RemoveHandler validate their arguments and register
 * with the shared manager from CurrentManager. WeakEventManager calls StartListening when a source
 * gets its first listener and StopListening once none remain; these hook OnTick, which hands each
 * tick to DeliverEvent for the registered listeners.
 */
using System;
using System.Windows;
using System.Windows.Threading;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.Components
{
  public sealed class TickWeakEventManager : WeakEventManager
  {
    public void OnTick(object sender, EventArgs e)
    {
      DeliverEvent(sender, e);
    }

    public static void AddHandler(DispatcherTimer source, IWeakEventListener handler)
    {
      if (source == null)
        throw new ArgumentNullException("source");
      if (handler == null)
        throw new ArgumentNullException("handler");
      // A null source or handler has already thrown ArgumentNullException, so only valid pairs
      // reach the manager.
      CurrentManager.ProtectedAddListener(source, handler);
    }

    public static void RemoveHandler(DispatcherTimer source, IWeakEventListener handler)
    {
      if (source == null)
        throw new ArgumentNullException("source");
      if (handler == null)
        throw new ArgumentNullException("handler");
      CurrentManager.ProtectedRemoveListener(source, handler);
    }

    protected override void StartListening(object source)
    {
      ((DispatcherTimer) source).Tick += new EventHandler(OnTick);
    }

    protected override void StopListening(object source)
    {
      ((DispatcherTimer) source).Tick -= new EventHandler(OnTick);
    }

    /// <summary>
    /// On first use it creates a manager and registers it with SetCurrentManager, so later calls
    /// find and reuse that instance.
    /// </summary>
    private static TickWeakEventManager CurrentManager
    {
      get
      {
        Type managerType = typeof (TickWeakEventManager);
        TickWeakEventManager currentManager = (TickWeakEventManager) GetCurrentManager(managerType);
        if (currentManager == null)
        {
          currentManager = new TickWeakEventManager();
          SetCurrentManager(managerType, currentManager);
        }
        return currentManager;
      }
    }
  }
}
