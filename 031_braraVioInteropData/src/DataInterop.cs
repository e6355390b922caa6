/*
 * Connects a COM connection point to .NET delegates. The provider finds the application's event
 * connection point on a container that it holds only weakly. Each add_ call builds a sink object,
 * registers it with Advise, and stores the returned cookie alongside the handler. When COM raises
 * an event on a sink, the matching sink method forwards the arguments, including by-reference
 * flags and strings, to the one delegate that sink carries, or returns if that slot is empty. Each
 * remove_ call unadvises the first sink whose delegate equals the given handler, and when the last
 * sink goes it releases the connection point so the next add starts over through Init; all adds
 * and removes lock on the provider instance.
 */
using braraVio.Interop.DbServer;
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace braraVio.Interop.Data
{
  /// <summary>
  /// This is the object handed to the connection point as the event sink. ClassInterfaceType.None
  /// means COM sees only the implemented ApplicationEventsDisp interface, and FHidden marks the
  /// type as hidden in type libraries. The provider creates one instance per subscription and fills
  /// only the delegate slot for that event, so every other callback on the instance finds null and
  /// returns.
  /// </summary>
  [ClassInterface(ClassInterfaceType.None)]
  [TypeLibType(TypeLibTypeFlags.FHidden)]
  public sealed class ApplicationEventsDisp_SinkHelper : ApplicationEventsDisp
  {
    /// <summary>
    /// These are the handler slots, one per event. A sink built by an add_ method of the provider
    /// has only the slot for that method's event filled in.
    /// </summary>
    public ApplicationEventsDisp_TimerEventHandler m_TimerDelegate;
    public ApplicationEventsDisp_CommandAvailableEventHandler m_CommandAvailableDelegate;
    public ApplicationEventsDisp_CommandEventHandler m_CommandDelegate;
    public ApplicationEventsDisp_DocTemplateSelectedEventHandler m_DocTemplateSelectedDelegate;
    public ApplicationEventsDisp_DocTypeSelectedEventHandler m_DocTypeSelectedDelegate;
    public ApplicationEventsDisp_DocSourceSelectedEventHandler m_DocSourceSelectedDelegate;
    public ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler m_ActiveWorkspaceGroupChangedDelegate;
    public ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler m_ActiveWorkspaceChangedDelegate;
    public ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler m_ActiveTableLayoutChangedDelegate;
    public ApplicationEventsDisp_MessageConfirmedEventHandler m_MessageConfirmedDelegate;
    public ApplicationEventsDisp_CommandAvailableExEventHandler m_CommandAvailableExDelegate;
    /// <summary>
    /// This holds the cookie returned by Advise, which the remove_ methods pass to Unadvise to
    /// detach this particular sink. It stays 0 until the provider overwrites it.
    /// </summary>
    public int m_dwCookie;

        public void Timer()
        {
            // The connection point calls every advised sink for each event. This null check
            // therefore limits the work to the one sink whose slot is in use and drops the call on
            // all others.
            if (this.m_TimerDelegate == null)
                return;
            this.m_TimerDelegate();
        }

        public void CommandAvailable(OrgDataCommandEnum A_1, ref bool A_2)
        {
            if (this.m_CommandAvailableDelegate == null)
                return;
            // A_2 is passed on by reference, so a value the handler writes to it goes back to the
            // COM caller through the same ref parameter.
            this.m_CommandAvailableDelegate(A_1, ref A_2);
        }

        public void Command(OrgDataCommandEnum A_1, ref bool A_2)
        {
            if (this.m_CommandDelegate == null)
                return;
            // The delegate declares its flag as out, so the handler must assign it. Whatever the
            // handler assigns replaces the incoming A_2 and is returned to the caller.
            this.m_CommandDelegate(A_1, out A_2);
        }

        public void DocTemplateSelected(FormControl A_1, ref string A_2, ref bool A_3)
        {
            if (this.m_DocTemplateSelectedDelegate == null)
                return;
            // The string and the flag are both passed by reference. The handler may replace the
            // text and set the flag, and both changes reach the COM caller.
            this.m_DocTemplateSelectedDelegate(A_1, ref A_2, ref A_3);
        }

        public void DocTypeSelected(FormControl A_1, ref string A_2, ref bool A_3)
        {
            if (this.m_DocTypeSelectedDelegate == null)
                return;
            // The forwarding is the same as in DocTemplateSelected: the form control is passed as
            // is, and the string and flag are passed by reference.
            this.m_DocTypeSelectedDelegate(A_1, ref A_2, ref A_3);
        }

        public void DocSourceSelected(FormControl A_1, ref string A_2, ref bool A_3)
        {
            if (this.m_DocSourceSelectedDelegate == null)
                return;
            // The string and flag written by the handler flow back to the source exactly as in the
            // other two selection events.
            this.m_DocSourceSelectedDelegate(A_1, ref A_2, ref A_3);
        }

        public void ActiveWorkspaceGroupChanged()
        {
            if (this.m_ActiveWorkspaceGroupChangedDelegate == null)
                return;
            // Parameterless notifications only invoke the handler, and nothing flows back to the
            // caller.
            this.m_ActiveWorkspaceGroupChangedDelegate();
        }

        public void ActiveWorkspaceChanged()
        {
            if (this.m_ActiveWorkspaceChangedDelegate == null)
                return;
            this.m_ActiveWorkspaceChangedDelegate();
        }

        public void ActiveTableLayoutChanged()
        {
            if (this.m_ActiveTableLayoutChangedDelegate == null)
                return;
            // This invokes the handler only for the sink that was created by
            // add_ActiveTableLayoutChanged.
            this.m_ActiveTableLayoutChangedDelegate();
        }

        public void MessageConfirmed(int A_1, OrgDataShowMessageEnum A_2)
        {
            if (this.m_MessageConfirmedDelegate == null)
                return;
            // Both values are passed by value, so nothing the handler does is returned to the
            // source.
            this.m_MessageConfirmedDelegate(A_1, A_2);
        }

        public void CommandAvailableEx(OrgDataCommandEnum A_1, ref bool A_2, ref bool A_3)
        {
            if (this.m_CommandAvailableExDelegate == null)
                return;
            // A_2 travels in and out by reference, while A_3 is an out parameter of the delegate.
            // The handler must therefore set A_3 before returning, and that value replaces what
            // the caller passed.
            this.m_CommandAvailableExDelegate(A_1, ref A_2, out A_3);
        }

        /// <summary>
        /// The cookie starts at 0, and the provider overwrites it immediately after Advise.
        /// </summary>
        internal ApplicationEventsDisp_SinkHelper() => this.m_dwCookie = 0;
    }

  internal sealed partial class ApplicationEventsDisp_EventProvider : ApplicationEventsDisp_Event, IDisposable
  {
    /// <summary>
    /// The container is held through a weak reference without resurrection tracking, so the
    /// provider does not keep the COM container alive. Init reads its Target, which is null once
    /// the container has been collected.
    /// </summary>
    private WeakReference m_wkConnectionPointContainer;
    /// <summary>
    /// This list holds every currently advised sink in the order it was added. It is null before
    /// the first add and becomes null again after the last sink is removed.
    /// </summary>
    private System.Collections.ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// The connection point is found by Init. A null value means it has not been initialised yet or
    /// was torn down after the last removal, and the add_ methods use exactly this test to decide
    /// whether to call Init.
    /// </summary>
    private IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Init asks the container for the connection point matching the event interface IID built
        /// from the byte array below, stores it, and starts a fresh empty sink list. Every caller
        /// holds the lock on the provider, so two threads cannot run Init at the same time.
        /// </summary>
        private void Init()
        {
            IConnectionPoint ppCP = null;
            Guid guid = new Guid(new byte[16]
            {
                11,
                120,
                36,
                244,
                70,
                248,
                167,
                64,
                167,
                21,
                117,
                159,
                198,
                1,
                123,
                223
            });
            ((IConnectionPointContainer)this.m_wkConnectionPointContainer.Target).FindConnectionPoint(ref guid, out ppCP);
            this.m_ConnectionPoint = ppCP;
            // The list is created together with the connection point so that both fields become
            // non-null at once. The remove_ methods test the list, and the add_ methods test the
            // connection point.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Each call creates and advises a new sink. Adding the same delegate twice therefore
        /// produces two sinks, two cookies and two callbacks per Timer event.
        /// </summary>
        public void add_Timer(ApplicationEventsDisp_TimerEventHandler A_1)
        {
            lock (this)
            {
                // On the first subscription, or the first one after everything was removed, this
                // re-acquires the connection point.
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                // Advise registers the sink with the COM source. If Advise throws, the sink is
                // never added to the list, and the only change left behind is a possible Init.
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                // The handler is stored after Advise. An event that arrives in between finds the
                // slot still null, and the sink ignores it.
                eventSinkHelper.m_TimerDelegate = A_1;
                // Keeping the sink in the list preserves the reference and cookie that the remove_
                // methods need later.
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// This detaches the first sink whose Timer delegate equals A_1. Delegate equality compares
        /// target and method, so a new delegate for the same method on the same object still
        /// matches. A handler that was never added matches nothing, and the state is left
        /// unchanged.
        /// </summary>
        public void remove_Timer(ApplicationEventsDisp_TimerEventHandler A_1)
        {
            lock (this)
            {
                // A null list means nothing was ever added, or every sink has already been
                // removed.
                if (this.m_aEventSinkHelpers == null)
                    return;
                // count is read before RemoveAt, so the test count == 1 below means this was the
                // only sink and the list is now empty. For example, with sinks for Timer and
                // Command (count 2), removing the Timer handler unadvises one sink and keeps the
                // connection point. Removing the Command handler afterwards sees count 1 and
                // releases the connection point.
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    // Sinks created for other events have a null Timer slot, so the null check
                    // skips them.
                    if (eventSinkHelper.m_TimerDelegate != null && eventSinkHelper.m_TimerDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        // Unadvise with the stored cookie stops the source from calling this sink.
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            // Releasing the runtime callable wrapper and nulling both fields
                            // returns the provider to its initial state, so a later add_ call runs
                            // Init again.
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        // Only one sink is removed per call. The loop also has to stop here
                        // because the list has shrunk and count no longer matches it.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// This follows the same subscription steps as add_Timer but stores the handler in the
        /// CommandAvailable slot.
        /// </summary>
        public void add_CommandAvailable(ApplicationEventsDisp_CommandAvailableEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_CommandAvailableDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// Only CommandAvailable slots are compared, so the same delegate instance added under a
        /// different event is not touched.
        /// </summary>
        public void remove_CommandAvailable(ApplicationEventsDisp_CommandAvailableEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_CommandAvailableDelegate != null && eventSinkHelper.m_CommandAvailableDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// This registers a Command handler on its own sink, with one sink and one cookie for each
        /// add.
        /// </summary>
        public void add_Command(ApplicationEventsDisp_CommandEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_CommandDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// If two sinks hold equal Command handlers, one call removes only the earlier one, and a
        /// second call is needed for the other.
        /// </summary>
        public void remove_Command(ApplicationEventsDisp_CommandEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_CommandDelegate != null && eventSinkHelper.m_CommandDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        // Unadvise runs after RemoveAt. If Unadvise throws, the exception leaves
                        // the method with the sink already gone from the list.
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// This subscribes a DocTemplateSelected handler, and the sink later forwards its string
        /// and flag to that handler by reference.
        /// </summary>
        public void add_DocTemplateSelected(
      ApplicationEventsDisp_DocTemplateSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_DocTemplateSelectedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// Matching, unadvising and teardown work as in remove_Timer, keyed on the
        /// DocTemplateSelected slot.
        /// </summary>
        public void remove_DocTemplateSelected(
      ApplicationEventsDisp_DocTemplateSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_DocTemplateSelectedDelegate != null && eventSinkHelper.m_DocTemplateSelectedDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        // Teardown happens when this was the last sink of any event, not merely
                        // the last DocTemplateSelected sink.
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Each call advises a separate sink, so the number of advised sinks always equals the
        /// length of the list.
        /// </summary>
        public void add_DocTypeSelected(
      ApplicationEventsDisp_DocTypeSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_DocTypeSelectedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// This method returns without any effect while the list is null.
        /// </summary>
        public void remove_DocTypeSelected(
      ApplicationEventsDisp_DocTypeSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_DocTypeSelectedDelegate != null && eventSinkHelper.m_DocTypeSelectedDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Init is reached only through the null test on the connection point, and that test runs
        /// while the lock is held.
        /// </summary>
        public void add_DocSourceSelected(
      ApplicationEventsDisp_DocSourceSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_DocSourceSelectedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// The search starts at the beginning of the list, so among equal handlers the one added
        /// first is removed first.
        /// </summary>
        public void remove_DocSourceSelected(
      ApplicationEventsDisp_DocSourceSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_DocSourceSelectedDelegate != null && eventSinkHelper.m_DocSourceSelectedDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// This subscribes a parameterless handler, which the sink invokes with no arguments.
        /// </summary>
        public void add_ActiveWorkspaceGroupChanged(
      ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_ActiveWorkspaceGroupChangedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// Only the ActiveWorkspaceGroupChanged slot is compared, and other slots are never looked
        /// at.
        /// </summary>
        public void remove_ActiveWorkspaceGroupChanged(
      ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_ActiveWorkspaceGroupChangedDelegate != null && eventSinkHelper.m_ActiveWorkspaceGroupChangedDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// This subscribes an ActiveWorkspaceChanged handler on a new sink and adds that sink to
        /// the list.
        /// </summary>
        public void add_ActiveWorkspaceChanged(
      ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_ActiveWorkspaceChangedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// Example: after handler h is added twice (count 2), the first call removes index 0 and
        /// keeps the connection point. The second call sees count 1 and releases the connection
        /// point.
        /// </summary>
        public void remove_ActiveWorkspaceChanged(
      ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_ActiveWorkspaceChangedDelegate != null && eventSinkHelper.m_ActiveWorkspaceChangedDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// This subscribes an ActiveTableLayoutChanged handler on a new sink, calling Init first if
        /// the connection point is null.
        /// </summary>
        public void add_ActiveTableLayoutChanged(
      ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_ActiveTableLayoutChangedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// Only the first sink with an equal ActiveTableLayoutChanged delegate is unadvised.
        /// </summary>
        public void remove_ActiveTableLayoutChanged(
      ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_ActiveTableLayoutChangedDelegate != null && eventSinkHelper.m_ActiveTableLayoutChangedDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// The handler receives the message number and the enum value, and no values are returned
        /// to the source.
        /// </summary>
        public void add_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_MessageConfirmedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// A matching MessageConfirmed sink is removed from the list and then unadvised, in that
        /// order.
        /// </summary>
        public void remove_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_MessageConfirmedDelegate != null && eventSinkHelper.m_MessageConfirmedDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// This subscribes a CommandAvailableEx handler, which the sink calls with one ref flag and
        /// one out flag.
        /// </summary>
        public void add_CommandAvailableEx(
      ApplicationEventsDisp_CommandAvailableExEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                    this.Init();
                ApplicationEventsDisp_SinkHelper eventSinkHelper = new ApplicationEventsDisp_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(eventSinkHelper, out pdwCookie);
                eventSinkHelper.m_dwCookie = pdwCookie;
                eventSinkHelper.m_CommandAvailableExDelegate = A_1;
                this.m_aEventSinkHelpers.Add(eventSinkHelper);
            }
        }

        /// <summary>
        /// This is the removal for CommandAvailableEx, keyed on its own slot.
        /// </summary>
        public void remove_CommandAvailableEx(
      ApplicationEventsDisp_CommandAvailableExEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers == null)
                    return;
                int count = this.m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; ++index)
                {
                    ApplicationEventsDisp_SinkHelper eventSinkHelper = (ApplicationEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                    if (eventSinkHelper.m_CommandAvailableExDelegate != null && eventSinkHelper.m_CommandAvailableExDelegate.Equals(A_1))
                    {
                        this.m_aEventSinkHelpers.RemoveAt(index);
                        this.m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
                        // When this was the last remaining sink, the connection point is released
                        // and both fields return to null.
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// The constructor only stores a weak reference, and no COM call happens until the first
        /// add_. The cast throws InvalidCastException when A_1 does not implement
        /// IConnectionPointContainer.
        /// </summary>
        public ApplicationEventsDisp_EventProvider(object A_1) => this.m_wkConnectionPointContainer = new WeakReference((IConnectionPointContainer)A_1, false);

        /// <summary>
        /// Dispose uses reflection to look up the non-public instance method named Finalize on the
        /// runtime type and invokes it directly. It then suppresses finalization so the garbage
        /// collector does not run that cleanup a second time.
        /// </summary>
        public void Dispose()
        {
            GetType().GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }

}
