/*
 * Bridges the dual event interface of a COM object to four .NET events through its connection
 * point, in the same way as the dispatch-interface provider. It holds the object's
 * IConnectionPointContainer only weakly and resolves the connection point on the first add through
 * Init. Every added handler gets its own advised FormControlEventsDual_SinkHelper, which stores
 * the cookie and that one delegate. Removing a handler unadvises the first sink holding an equal
 * delegate. When no sinks remain for any event, the connection point is released and both fields
 * return to null. All accessors serialize on a lock on this instance.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace braraVio.Interop.Data
{
    internal sealed partial class FormControlEventsDual_EventProvider : FormControlEventsDual_Event, IDisposable
    {
        /// <summary>
        /// Short weak reference, so the RCW can still be collected. After collection Target returns
        /// null, and any later Init fails at FindConnectionPoint.
        /// </summary>
        private WeakReference m_wkConnectionPointContainer;
        /// <summary>
        /// Sinks for every event share this list. A null list signals that there is no active
        /// connection.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Non-null exactly while at least one sink is advised. It is cleared when the last sink is
        /// removed.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
    
        /// <summary>
        /// Called only by add accessors, while holding the lock, when there is no connection point
        /// yet.
        /// </summary>
        private void Init()
        {
            IConnectionPoint MP = null;
            IConnectionPointContainer MC;
            Guid MG;
            // Identifier of the dual event interface, built from its raw 16 bytes.
            MG = new Guid(new byte[] {0x1a, 0x33, 0x58, 0x16, 0x66, 0x7f, 0x96, 0x42
                , 0xb6, 0xc5, 0x52, 0x8c, 0x57, 0xa7, 0xe7, 0xd3});
            MC = (IConnectionPointContainer)m_wkConnectionPointContainer.Target;
            // If the container does not support this interface, the failing HRESULT surfaces as an
            // exception and Init leaves the state untouched.
            MC.FindConnectionPoint(ref MG, out MP);
            m_ConnectionPoint = MP;
            // Reaching here always starts with an empty list, since the list and the connection
            // point are nulled together.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }		
		
		/// <summary>
		/// The cast queries the RCW for IConnectionPointContainer at construction. An unsupported
		/// object therefore throws InvalidCastException immediately.
		/// </summary>
		public FormControlEventsDual_EventProvider(object RCW)
        {
            m_wkConnectionPointContainer = new WeakReference((IConnectionPointContainer)RCW, false);
        }

        public event FormControlEventsDual_DocTemplateSelectedEventHandler DocTemplateSelected
        {
            add
            {	
                // One lock guards all four events, so concurrent add and remove calls cannot race
                // on Init or on the shared list.
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_ConnectionPoint == null)
                        Init();

                    // There is one sink per handler, so each subscription can be cancelled
                    // independently by its own cookie.
                    FormControlEventsDual_SinkHelper FormControlEventsDual_SinkHelper = new FormControlEventsDual_SinkHelper();
                    int cookie = 0;
                    // Between Advise and the assignment two lines below, an incoming call sees a
                    // null delegate and is dropped by the sink.
                    m_ConnectionPoint.Advise(FormControlEventsDual_SinkHelper, out cookie);
                    FormControlEventsDual_SinkHelper.m_dwCookie = cookie;
                    FormControlEventsDual_SinkHelper.m_DocTemplateSelectedDelegate = value;
                    // If Advise throws, this line is skipped, the list stays as it was, and the
                    // lock is freed in finally.
                    m_aEventSinkHelpers.Add(FormControlEventsDual_SinkHelper);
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
                    // Nothing has been subscribed, or all sinks were already released, so there is
                    // nothing to remove.
                    if (m_aEventSinkHelpers == null)
                        return;
                    // This is the size before removal. Comparing it with 1 tells whether the list
                    // becomes empty.
                    int count = m_aEventSinkHelpers.Count;

                    for (int index = 0; index < count; ++index)
                    {
                        FormControlEventsDual_SinkHelper FormControlEventsDual_SinkHelper = (FormControlEventsDual_SinkHelper)m_aEventSinkHelpers[index];
                        // Equal delegates match by target and method. Sinks belonging to other
                        // events carry null in this field and are passed over.
                        if (FormControlEventsDual_SinkHelper.m_DocTemplateSelectedDelegate != null && FormControlEventsDual_SinkHelper.m_DocTemplateSelectedDelegate.Equals((object)value))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(FormControlEventsDual_SinkHelper.m_dwCookie);
                            // Example: with sinks for DocTypeSelected and Changed, the count is 2
                            // and the connection point is kept. Removing the last remaining sink
                            // sees a count of 1 and triggers the release.
                            if (count <= 1)
                            {
                                // Releases the RCW for the connection point. The next add then
                                // finds a null field and calls Init again.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = (IConnectionPoint)null;
                                this.m_aEventSinkHelpers = (System.Collections.ArrayList)null;
                            }
                            // Stops after the first match, so a handler added twice needs two
                            // removes.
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
		/// Identical to DocTemplateSelected except that the handler goes into the sink's
		/// DocTypeSelected field.
		/// </summary>
		public event FormControlEventsDual_DocTypeSelectedEventHandler DocTypeSelected
        {
            add
            {	
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_ConnectionPoint == null)
                        Init();

                    FormControlEventsDual_SinkHelper FormControlEventsDual_SinkHelper = new FormControlEventsDual_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(FormControlEventsDual_SinkHelper, out cookie);
                    FormControlEventsDual_SinkHelper.m_dwCookie = cookie;
                    FormControlEventsDual_SinkHelper.m_DocTypeSelectedDelegate = value;
                    m_aEventSinkHelpers.Add(FormControlEventsDual_SinkHelper);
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
                        FormControlEventsDual_SinkHelper FormControlEventsDual_SinkHelper = (FormControlEventsDual_SinkHelper)m_aEventSinkHelpers[index];
                        // Only sinks created by this event's add accessor have this field set.
                        if (FormControlEventsDual_SinkHelper.m_DocTypeSelectedDelegate != null && FormControlEventsDual_SinkHelper.m_DocTypeSelectedDelegate.Equals((object)value))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(FormControlEventsDual_SinkHelper.m_dwCookie);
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
		/// DocSourceSelected uses the same sink type and shared state, and only the stored delegate
		/// field changes.
		/// </summary>
		public event FormControlEventsDual_DocSourceSelectedEventHandler DocSourceSelected
        {
            add
            {	
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_ConnectionPoint == null)
                        Init();

                    FormControlEventsDual_SinkHelper FormControlEventsDual_SinkHelper = new FormControlEventsDual_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(FormControlEventsDual_SinkHelper, out cookie);
                    FormControlEventsDual_SinkHelper.m_dwCookie = cookie;
                    FormControlEventsDual_SinkHelper.m_DocSourceSelectedDelegate = value;
                    m_aEventSinkHelpers.Add(FormControlEventsDual_SinkHelper);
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
                        FormControlEventsDual_SinkHelper FormControlEventsDual_SinkHelper = (FormControlEventsDual_SinkHelper)m_aEventSinkHelpers[index];
                        if (FormControlEventsDual_SinkHelper.m_DocSourceSelectedDelegate != null && FormControlEventsDual_SinkHelper.m_DocSourceSelectedDelegate.Equals((object)value))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(FormControlEventsDual_SinkHelper.m_dwCookie);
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
		/// The parameterless Changed event still costs one advised sink per handler, counted with
		/// the others.
		/// </summary>
		public event FormControlEventsDual_ChangedEventHandler Changed
        {
            add
            {	
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_ConnectionPoint == null)
                        Init();

                    FormControlEventsDual_SinkHelper FormControlEventsDual_SinkHelper = new FormControlEventsDual_SinkHelper();
                    int cookie = 0;
                    m_ConnectionPoint.Advise(FormControlEventsDual_SinkHelper, out cookie);
                    FormControlEventsDual_SinkHelper.m_dwCookie = cookie;
                    FormControlEventsDual_SinkHelper.m_ChangedDelegate = value;
                    m_aEventSinkHelpers.Add(FormControlEventsDual_SinkHelper);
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
                        FormControlEventsDual_SinkHelper FormControlEventsDual_SinkHelper = (FormControlEventsDual_SinkHelper)m_aEventSinkHelpers[index];
                        if (FormControlEventsDual_SinkHelper.m_ChangedDelegate != null && FormControlEventsDual_SinkHelper.m_ChangedDelegate.Equals((object)value))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(FormControlEventsDual_SinkHelper.m_dwCookie);
                            // Because the list is shared, this release can be triggered by
                            // removing a handler of any of the four events.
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
		/// Invokes the non-public Finalize found by reflection to clean up immediately, then calls
		/// SuppressFinalize so it does not run again later.
		/// </summary>
		public void Dispose()
        {
            GetType().GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
	}
}
