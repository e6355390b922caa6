/*
 * Exposes the COM source's outgoing event interface as .NET add/remove pairs. Each added handler
 * gets its own ApplicationEventsDual_SinkHelper, which is registered with the container's
 * connection point through Advise and kept in one shared list together with its cookie. Init
 * fetches the connection point lazily on the first add, from a container held only through a weak
 * reference. The connection point is released once the last helper of any event type is removed,
 * and the next add fetches it again. Every add and remove locks the provider instance, so the list
 * and the connection point change for one caller at a time.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using ComTypes = System.Runtime.InteropServices.ComTypes;
namespace braraVio.Interop.Data
{
    internal sealed partial class ApplicationEventsDual_EventProvider : ApplicationEventsDual_Event, IDisposable
    {
        /// <summary>
        /// Holds the source object passed to the constructor as a short weak reference, so the
        /// provider does not keep it alive by itself; Init dereferences it each time a connection
        /// point has to be fetched.
        /// </summary>
        private WeakReference m_wkConnectionPointContainer;
        /// <summary>
        /// One entry per advised handler, shared by all eleven event types. It is null before the
        /// first add and again after the last remove, and its count decides when the connection
        /// point is released.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null until the first add and again after the last remove; every add method tests it to
        /// decide whether Init must run first.
        /// </summary>
        private ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Runs under the lock, from an add method, when no connection point is held. It asks the
        /// container for the connection point of the event interface and starts an empty helper
        /// list, so the list and the connection point appear together.
        /// </summary>
        private void Init()
        {
            ComTypes.IConnectionPoint connectionPoint = null;
            // The connection point is chosen by this interface ID, in the byte layout the
            // Guid(byte[]) constructor expects; Advise later hands it sink helpers, so it has to
            // identify the interface those helpers implement.
            Guid guid = new Guid(new byte[]
            {
                239,
                251,
                128,
                169,
                172,
                215,
                97,
                76,
                133,
                116,
                122,
                57,
                187,
                8,
                145,
                173
            });
            ((ComTypes.IConnectionPointContainer)m_wkConnectionPointContainer.Target).FindConnectionPoint(ref guid, out connectionPoint);
            // The fields are assigned only after the lookup succeeds. If the weakly held container
            // has been collected, Target is null, the lookup throws a NullReferenceException, and
            // the provider keeps no connection point.
            m_ConnectionPoint = connectionPoint;
            // Init runs only while the connection point is null, which is before the first add or
            // after the last remove nulled the list, so no tracked helper is lost by replacing it.
            m_aEventSinkHelpers = new ArrayList();
            return;
        }
        /// <summary>
        /// Subscribes A_1 to the Timer event. Every call creates and advises a separate sink
        /// helper, so adding the same delegate twice makes two COM connections and two invocations
        /// per event, and each needs its own remove.
        /// </summary>
        public void add_Timer(ApplicationEventsDual_TimerEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            // Locking the provider makes the lazy Init, the Advise and the list update a single
            // step with respect to other add and remove calls on this instance.
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                // A new helper has every delegate field null; only the Timer field is set below,
                // so its other callbacks do nothing for this subscription.
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                // Advise registers the helper with the source and returns the cookie that Unadvise
                // needs later; if Advise throws, the helper is never added to the list.
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                // Cookie and delegate are stored after Advise returns. Should the source call the
                // helper before then, the helper's null check skips that call.
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_TimerDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Unsubscribes the first helper whose Timer delegate equals A_1. This uses delegate
        /// equality (same target and method), not reference identity. Nothing happens when no
        /// helper matches or when nothing is currently advised.
        /// </summary>
        public void remove_Timer(ApplicationEventsDual_TimerEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    // count is read once, before the loop. That is enough because the loop breaks
                    // straight after its only RemoveAt, so it visits no index after the list
                    // shrinks. The count includes helpers of every event type, not just Timer
                    // ones.
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        // Helpers advised for other events have a null Timer delegate, so the null
                        // test skips them.
                        if (helper.m_TimerDelegate != null && helper.m_TimerDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            // Unadvise with the stored cookie ends this helper's own connection;
                            // helpers for other handlers keep theirs.
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // count is the size before the removal, so count <= 1 means this was
                            // the last helper of any event. Example: one Timer and one Command
                            // handler give count 2 on the first remove, which keeps the connection
                            // point; the later remove sees count 1 and releases it.
                            if (count <= 1)
                            {
                                // ReleaseComObject drops the runtime wrapper's reference. Nulling
                                // both fields returns the provider to its starting state, so the
                                // next add runs Init again.
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Same steps as add_Timer, but A_1 goes into m_CommandAvailableDelegate, which the
        /// helper's CommandAvailable callback invokes with the command value and a by-ref flag.
        /// </summary>
        public void add_CommandAvailable(ApplicationEventsDual_CommandAvailableEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_CommandAvailableDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Removes the first helper whose CommandAvailable delegate equals A_1. Whether the
        /// connection point is released still depends on the total helper count across all events.
        /// </summary>
        public void remove_CommandAvailable(ApplicationEventsDual_CommandAvailableEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_CommandAvailableDelegate != null && helper.m_CommandAvailableDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Advises a new helper whose m_CommandDelegate is A_1. The helper passes its flag to this
        /// delegate as an out argument, so the handler must assign it before returning.
        /// </summary>
        public void add_Command(ApplicationEventsDual_CommandEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_CommandDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Matches only on the Command delegate; a helper holding the same method under another
        /// event field is never removed here.
        /// </summary>
        public void remove_Command(ApplicationEventsDual_CommandEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_CommandDelegate != null && helper.m_CommandDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Advises a new helper for DocTemplateSelected; the handler receives the form control plus
        /// a string and a flag that it can change for the caller.
        /// </summary>
        public void add_DocTemplateSelected(ApplicationEventsDual_DocTemplateSelectedEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_DocTemplateSelectedDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Removes at most one matching DocTemplateSelected helper per call, so a delegate added
        /// twice needs two removes.
        /// </summary>
        public void remove_DocTemplateSelected(ApplicationEventsDual_DocTemplateSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_DocTemplateSelectedDelegate != null && helper.m_DocTemplateSelectedDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Advises a new helper whose DocTypeSelected field is A_1; the signature matches the
        /// template and source variants.
        /// </summary>
        public void add_DocTypeSelected(ApplicationEventsDual_DocTypeSelectedEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_DocTypeSelectedDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Unadvises the first helper whose DocTypeSelected delegate equals A_1. After the last
        /// helper of any kind is gone, the connection point is released.
        /// </summary>
        public void remove_DocTypeSelected(ApplicationEventsDual_DocTypeSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_DocTypeSelectedDelegate != null && helper.m_DocTypeSelectedDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Advises a new helper whose DocSourceSelected field is A_1; every other field of that
        /// helper stays null.
        /// </summary>
        public void add_DocSourceSelected(ApplicationEventsDual_DocSourceSelectedEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_DocSourceSelectedDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Searches helpers in the order they were added and drops only the earliest match for the
        /// DocSourceSelected delegate.
        /// </summary>
        public void remove_DocSourceSelected(ApplicationEventsDual_DocSourceSelectedEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_DocSourceSelectedDelegate != null && helper.m_DocSourceSelectedDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Subscribes a parameterless handler to ActiveWorkspaceGroupChanged through its own helper
        /// and cookie.
        /// </summary>
        public void add_ActiveWorkspaceGroupChanged(ApplicationEventsDual_ActiveWorkspaceGroupChangedEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_ActiveWorkspaceGroupChangedDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// If the list is null because the last handler was already removed, this returns without
        /// touching the connection point.
        /// </summary>
        public void remove_ActiveWorkspaceGroupChanged(ApplicationEventsDual_ActiveWorkspaceGroupChangedEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_ActiveWorkspaceGroupChangedDelegate != null && helper.m_ActiveWorkspaceGroupChangedDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Subscribes a parameterless handler to ActiveWorkspaceChanged; Init runs first if no
        /// connection point is held.
        /// </summary>
        public void add_ActiveWorkspaceChanged(ApplicationEventsDual_ActiveWorkspaceChangedEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_ActiveWorkspaceChangedDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Matches on the ActiveWorkspaceChanged delegate only, then unadvises that helper's
        /// cookie.
        /// </summary>
        public void remove_ActiveWorkspaceChanged(ApplicationEventsDual_ActiveWorkspaceChangedEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_ActiveWorkspaceChangedDelegate != null && helper.m_ActiveWorkspaceChangedDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Subscribes a parameterless handler to ActiveTableLayoutChanged through a fresh helper.
        /// </summary>
        public void add_ActiveTableLayoutChanged(ApplicationEventsDual_ActiveTableLayoutChangedEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_ActiveTableLayoutChangedDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Removing the last helper here releases the shared connection point even though it was
        /// fetched by another event's add.
        /// </summary>
        public void remove_ActiveTableLayoutChanged(ApplicationEventsDual_ActiveTableLayoutChangedEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_ActiveTableLayoutChangedDelegate != null && helper.m_ActiveTableLayoutChangedDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Subscribes a handler that receives an integer and an OrgDataShowMessageEnum value, both
        /// by value, so nothing flows back to the source.
        /// </summary>
        public void add_MessageConfirmed(ApplicationEventsDual_MessageConfirmedEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_MessageConfirmedDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Drops the earliest helper whose MessageConfirmed delegate equals A_1 and unadvises it.
        /// </summary>
        public void remove_MessageConfirmed(ApplicationEventsDual_MessageConfirmedEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_MessageConfirmedDelegate != null && helper.m_MessageConfirmedDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Advises a helper for CommandAvailableEx, whose handler gets one flag by reference and
        /// another as an out argument it must assign.
        /// </summary>
        public void add_CommandAvailableEx(ApplicationEventsDual_CommandAvailableExEventHandler A_1)
        {
            ApplicationEventsDual_SinkHelper ApplicationEventsDual_SinkHelper;
            int dwCookie;
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                ApplicationEventsDual_SinkHelper = new ApplicationEventsDual_SinkHelper();
                dwCookie = 0;
                m_ConnectionPoint.Advise(ApplicationEventsDual_SinkHelper, out dwCookie);
                ApplicationEventsDual_SinkHelper.m_dwCookie = dwCookie;
                ApplicationEventsDual_SinkHelper.m_CommandAvailableExDelegate = A_1;
                m_aEventSinkHelpers.Add(ApplicationEventsDual_SinkHelper);
            }
        }
        /// <summary>
        /// Same lookup and release rule as the other removes, keyed on
        /// m_CommandAvailableExDelegate.
        /// </summary>
        public void remove_CommandAvailableEx(ApplicationEventsDual_CommandAvailableExEventHandler A_1)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers != null)
                {
                    int count = m_aEventSinkHelpers.Count;
                    for (int num = 0; num < count; num++)
                    {
                        ApplicationEventsDual_SinkHelper helper = (ApplicationEventsDual_SinkHelper)m_aEventSinkHelpers[num];
                        if (helper.m_CommandAvailableExDelegate != null && helper.m_CommandAvailableExDelegate.Equals(A_1))
                        {
                            m_aEventSinkHelpers.RemoveAt(num);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (count <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                                break;
                            }
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// The source must implement IConnectionPointContainer, or the cast throws
        /// InvalidCastException. A null source passes the cast and fails only at the first add, in
        /// Init. Nothing is connected until the first add.
        /// </summary>
        public ApplicationEventsDual_EventProvider(object A_1)
        {
            m_wkConnectionPointContainer = new WeakReference((ComTypes.IConnectionPointContainer)A_1, false);
            return;
        }
        /// <summary>
        /// Runs the non-public instance method named Finalize, found by reflection on the runtime
        /// type. It then suppresses finalization so the garbage collector does not run that cleanup
        /// a second time.
        /// </summary>
        public void Dispose()
        {
            GetType().GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            GC.SuppressFinalize(this);
            return;
        }
    }
}
