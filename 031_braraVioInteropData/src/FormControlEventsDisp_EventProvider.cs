/*
 * Exposes four .NET events on top of a COM object's outgoing event interface by managing
 * connection point subscriptions. The constructor keeps only a weak reference to the object's
 * IConnectionPointContainer. The first handler added calls Init, which looks up the connection
 * point and creates the list of sink helpers. Each add advises a new
 * FormControlEventsDisp_SinkHelper and records its cookie and its one delegate. Each remove
 * unadvises the first helper holding an equal delegate, and releases the connection point when
 * that helper was the last one across all four events. Every accessor locks on this instance.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace braraVio.Interop.Data
{
    internal sealed partial class FormControlEventsDisp_EventProvider : FormControlEventsDisp_Event, IDisposable
    {
        /// <summary>
        /// Weak, so this provider does not keep the COM object alive. If the object has been
        /// collected, Target is null and the FindConnectionPoint call in Init throws
        /// NullReferenceException.
        /// </summary>
        private WeakReference m_wkConnectionPointContainer;
        /// <summary>
        /// One list of sink helpers shared by all four events. It is null until Init runs and is
        /// reset to null when the last helper is removed, and its count decides when the connection
        /// point is released.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Connection point found by Init. Null means there is no live subscription, which makes
        /// the next add call Init again.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
    
        /// <summary>
        /// Binds to the connection point lazily. It is called only from an add accessor, under the
        /// lock, while m_ConnectionPoint is null.
        /// </summary>
        private void Init()
        {
            IConnectionPoint MP = null;
            IConnectionPointContainer MC;
            Guid MG;
            // Identifier of the outgoing interface to subscribe to, passed as its 16 raw bytes in
            // the order the Guid byte-array constructor expects.
            MG = new Guid(new byte[] {0x24, 0x99, 0xa7, 0xa8, 0xf0, 0x7, 0xea, 0x49
                , 0x81, 0x51, 0x43, 0xc4, 0x76, 0xef, 0x19, 0x2e});
            MC = (IConnectionPointContainer)m_wkConnectionPointContainer.Target;
            // A failing HRESULT from the container is raised by interop as an exception, which
            // leaves both fields below unchanged.
            MC.FindConnectionPoint(ref MG, out MP);
            m_ConnectionPoint = MP;
            // Creating a fresh list is consistent because remove always nulls this list together
            // with m_ConnectionPoint.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }		
		
		/// <summary>
		/// Casting RCW queries it for IConnectionPointContainer, so an object lacking that
		/// interface throws InvalidCastException here. No connection is made until the first
		/// handler is added.
		/// </summary>
		public FormControlEventsDisp_EventProvider(object RCW)
        {
            m_wkConnectionPointContainer = new WeakReference((IConnectionPointContainer)RCW, false);
        }

        public event FormControlEventsDisp_DocTemplateSelectedEventHandler DocTemplateSelected
        {
            add
            {	
                // Locking on the instance serializes the null check, Init and list changes of
                // every add and remove across all four events.
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_ConnectionPoint == null)
                        Init();

                    // Each handler gets its own sink and its own Advise. Adding the same delegate
                    // twice therefore makes two subscriptions, and the handler runs twice per
                    // event.
                    FormControlEventsDisp_SinkHelper FormControlEventsDisp_SinkHelper = new FormControlEventsDisp_SinkHelper();
                    int cookie = 0;
                    // The sink is advised before its delegate is set. A callback arriving in
                    // between finds a null delegate, and the sink ignores it.
                    m_ConnectionPoint.Advise(FormControlEventsDisp_SinkHelper, out cookie);
                    // The cookie is what remove later passes to Unadvise to cancel exactly this
                    // subscription.
                    FormControlEventsDisp_SinkHelper.m_dwCookie = cookie;
                    FormControlEventsDisp_SinkHelper.m_DocTemplateSelectedDelegate = value;
                    // The helper is recorded only after Advise succeeds. If Advise throws, nothing
                    // is added and finally still releases the lock.
                    m_aEventSinkHelpers.Add(FormControlEventsDisp_SinkHelper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }

            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // A null list means nothing was added yet or everything was already removed,
                    // so removal does nothing.
                    if (m_aEventSinkHelpers == null)
                        return;
                    // The count is read before removing. A count of 1 therefore means the matched
                    // helper is the only one left.
                    int count = m_aEventSinkHelpers.Count;

                    for (int index = 0; index < count; ++index)
                    {
                        FormControlEventsDisp_SinkHelper FormControlEventsDisp_SinkHelper = (FormControlEventsDisp_SinkHelper)m_aEventSinkHelpers[index];
                        // Delegate equality compares target and method, so a separately created
                        // but equal delegate still matches. Helpers made for other events hold
                        // null here and are skipped. Only the first match is removed.
                        if (FormControlEventsDisp_SinkHelper.m_DocTemplateSelectedDelegate != null && FormControlEventsDisp_SinkHelper.m_DocTemplateSelectedDelegate.Equals((object)value))
                        {
                            // RemoveAt shifts later items, but the loop breaks right after, so the
                            // stale count and index are never used again.
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(FormControlEventsDisp_SinkHelper.m_dwCookie);
                            // Example: one DocTemplateSelected and one Changed handler give a
                            // count of 2, so removing either keeps the connection point. Removing
                            // the remaining handler then sees a count of 1 and releases it.
                            if (count <= 1)
                            {
                                // Drops this RCW's reference to the connection point. Nulling both
                                // fields makes the next add call Init again.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = (IConnectionPoint)null;
                                this.m_aEventSinkHelpers = (System.Collections.ArrayList)null;
                            }
                            break;
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
		
		/// <summary>
		/// Same add and remove flow as DocTemplateSelected, with the handler kept in the sink's
		/// DocTypeSelected slot. It shares the lock, list and connection point with the other
		/// events.
		/// </summary>
		public event FormControlEventsDisp_DocTypeSelectedEventHandler DocTypeSelected
        {
            add
            {	
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_ConnectionPoint == null)
                        Init();

                    FormControlEventsDisp_SinkHelper FormControlEventsDisp_SinkHelper = new FormControlEventsDisp_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(FormControlEventsDisp_SinkHelper, out cookie);
                    FormControlEventsDisp_SinkHelper.m_dwCookie = cookie;
                    FormControlEventsDisp_SinkHelper.m_DocTypeSelectedDelegate = value;
                    m_aEventSinkHelpers.Add(FormControlEventsDisp_SinkHelper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }

            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_aEventSinkHelpers == null)
                        return;
                    int count = m_aEventSinkHelpers.Count;

                    for (int index = 0; index < count; ++index)
                    {
                        FormControlEventsDisp_SinkHelper FormControlEventsDisp_SinkHelper = (FormControlEventsDisp_SinkHelper)m_aEventSinkHelpers[index];
                        // Matching only this event's field means a delegate registered for a
                        // different event is never removed here.
                        if (FormControlEventsDisp_SinkHelper.m_DocTypeSelectedDelegate != null && FormControlEventsDisp_SinkHelper.m_DocTypeSelectedDelegate.Equals((object)value))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(FormControlEventsDisp_SinkHelper.m_dwCookie);
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = (IConnectionPoint)null;
                                this.m_aEventSinkHelpers = (System.Collections.ArrayList)null;
                            }
                            break;
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
		
		/// <summary>
		/// DocSourceSelected follows the identical pattern, and only the sink field that holds the
		/// handler differs.
		/// </summary>
		public event FormControlEventsDisp_DocSourceSelectedEventHandler DocSourceSelected
        {
            add
            {	
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_ConnectionPoint == null)
                        Init();

                    FormControlEventsDisp_SinkHelper FormControlEventsDisp_SinkHelper = new FormControlEventsDisp_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(FormControlEventsDisp_SinkHelper, out cookie);
                    FormControlEventsDisp_SinkHelper.m_dwCookie = cookie;
                    FormControlEventsDisp_SinkHelper.m_DocSourceSelectedDelegate = value;
                    m_aEventSinkHelpers.Add(FormControlEventsDisp_SinkHelper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }

            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_aEventSinkHelpers == null)
                        return;
                    int count = m_aEventSinkHelpers.Count;

                    for (int index = 0; index < count; ++index)
                    {
                        FormControlEventsDisp_SinkHelper FormControlEventsDisp_SinkHelper = (FormControlEventsDisp_SinkHelper)m_aEventSinkHelpers[index];
                        if (FormControlEventsDisp_SinkHelper.m_DocSourceSelectedDelegate != null && FormControlEventsDisp_SinkHelper.m_DocSourceSelectedDelegate.Equals((object)value))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(FormControlEventsDisp_SinkHelper.m_dwCookie);
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = (IConnectionPoint)null;
                                this.m_aEventSinkHelpers = (System.Collections.ArrayList)null;
                            }
                            break;
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
		
		/// <summary>
		/// Changed handlers take no arguments, but they are subscribed and counted in the same
		/// shared list as the other three events.
		/// </summary>
		public event FormControlEventsDisp_ChangedEventHandler Changed
        {
            add
            {	
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_ConnectionPoint == null)
                        Init();

                    FormControlEventsDisp_SinkHelper FormControlEventsDisp_SinkHelper = new FormControlEventsDisp_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(FormControlEventsDisp_SinkHelper, out cookie);
                    FormControlEventsDisp_SinkHelper.m_dwCookie = cookie;
                    FormControlEventsDisp_SinkHelper.m_ChangedDelegate = value;
                    m_aEventSinkHelpers.Add(FormControlEventsDisp_SinkHelper);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }

            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_aEventSinkHelpers == null)
                        return;
                    int count = m_aEventSinkHelpers.Count;

                    for (int index = 0; index < count; ++index)
                    {
                        FormControlEventsDisp_SinkHelper FormControlEventsDisp_SinkHelper = (FormControlEventsDisp_SinkHelper)m_aEventSinkHelpers[index];
                        if (FormControlEventsDisp_SinkHelper.m_ChangedDelegate != null && FormControlEventsDisp_SinkHelper.m_ChangedDelegate.Equals((object)value))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(FormControlEventsDisp_SinkHelper.m_dwCookie);
                            if (count <= 1)
                            {
                                System.Runtime.InteropServices.Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = (IConnectionPoint)null;
                                this.m_aEventSinkHelpers = (System.Collections.ArrayList)null;
                            }
                            break;
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }
		/// <summary>
		/// Runs this type's non-public Finalize through reflection so that its cleanup happens now.
		/// It then suppresses finalization so the garbage collector does not run it a second time.
		/// </summary>
		public void Dispose()
        {
            GetType().GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
	}
}
