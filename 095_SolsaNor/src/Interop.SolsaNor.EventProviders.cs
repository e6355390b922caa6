/*
 * Connects .NET event handlers to the COM connection points of four event source interfaces
 * (providers, timer, lines, calls) and declares a COM timer class, two packed structs and an
 * enumerable COM collection class. Each event provider takes an IConnectionPointContainer in its
 * constructor and finds its connection point lazily, on the first handler added. Every add creates
 * one sink helper that holds that single delegate, advises the helper on the connection point and
 * keeps the returned cookie. A remove finds the first helper whose delegate equals the handler,
 * unadvises it by cookie, and releases the connection point once no helpers remain, so the next
 * add starts over through Init. All add and remove calls lock on the provider instance.
 */
#pragma warning disable 1591

namespace SolsaNor
{
    /// <summary>
    /// The COM event source calls this sink directly. It exposes no class interface, only the
    /// __TAPIProviders methods it implements.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class __TAPIProviders_SinkHelper : __TAPIProviders
	{
        /// <summary>
        /// At most one of the two delegates is set on any helper, because each add_* call creates
        /// its own helper.
        /// </summary>
        public __TAPIProviders_AddedEventHandler m_AddedDelegate;
        public __TAPIProviders_RemovedEventHandler m_RemovedDelegate;
        /// <summary>
        /// The connection point assigns this cookie in Advise. Unadvise needs the same value to
        /// detach exactly this helper.
        /// </summary>
        public int m_dwCookie;
        
		
		/// <summary>
		/// The helper is advised for the whole interface, so it also receives Removed calls. The
		/// null check makes a helper built for Added ignore them, and also ignore events that
		/// arrive between Advise and the delegate assignment.
		/// </summary>
		public void Added(ref  TAPIProvider provider)
		{
			if ((this.m_AddedDelegate != null))
			{
				// provider is passed by ref, so a handler that assigns to it hands the new
				// reference back to Added's caller.
				this.m_AddedDelegate(ref provider);
				return;
			}
		}
		
		/// <summary>
		/// This mirrors Added. Helpers created through add_Added have a null m_RemovedDelegate and
		/// do nothing here.
		/// </summary>
		public void Removed(ref  TAPIProvider provider)
		{
			if ((this.m_RemovedDelegate != null))
			{
				this.m_RemovedDelegate(ref provider);
				return;
			}
		}
		
        /// <summary>
        /// Internal, so only the event provider creates helpers. The cookie and delegates start
        /// cleared until add_* fills them in.
        /// </summary>
        internal __TAPIProviders_SinkHelper()
		{
            this.m_dwCookie = 0;
            this.m_AddedDelegate = null;
            this.m_RemovedDelegate = null;
		}
	}
	
    internal sealed partial class __TAPIProviders_EventProvider : __TAPIProviders_Event, System.IDisposable
	{
        /// <summary>
        /// This is the event source passed to the constructor. It is kept so Init can find the
        /// connection point again after the last handler is removed.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one sink helper per added handler, for both Added and Removed. It is null before
        /// the first add and after the last remove.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// The connection point is null until the first add, and set back to null when the last
        /// helper is removed. A null value is what triggers Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
		/// <summary>
		/// Runs inside the lock of an add_* method whenever the connection point is null. Both the
		/// connection point and a fresh, empty helper list are set up, so the list always exists
		/// whenever the connection point does.
		/// </summary>
		private void Init()
		{
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
            // Builds the interface id of the event interface from its 16 bytes. This is the key
            // that FindConnectionPoint looks up.
            System.Guid tmpGuid = new System.Guid(new byte[]{
                        120, 
                        238, 
                        58, 
                        93, 
                        125, 
                        0, 
                        203, 
                        69, 
                        128, 
                        200, 
                        20, 
                        159, 
                        156, 
                        39, 
                        130, 
                        67});
            // FindConnectionPoint receives the id by ref, as the ComTypes signature requires.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpGuid, out tmpConnectionPoint);
            this.m_ConnectionPoint = tmpConnectionPoint;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
		}
		
		/// <summary>
		/// Adding the same handler twice creates two helpers and two advises. Each remove_Added
		/// call then detaches only one of them.
		/// </summary>
		public void add_Added(__TAPIProviders_AddedEventHandler handler)
		{
            // Locking on this serializes all add and remove calls, for both events, on this
            // provider.
            System.Threading.Monitor.Enter(this);
			try
			{
                // A null connection point means either the first add or an add after the last
                // remove.
                if ((this.m_ConnectionPoint == null))
				{
					this.Init();
				}
				// One helper is created per handler, not per event, so the connection point sees
				// one separate sink for each handler.
				__TAPIProviders_SinkHelper sh = new __TAPIProviders_SinkHelper();
                int dwCookie = 0;
				// If Advise throws, the helper is never stored, and the finally block still
				// releases the lock.
				m_ConnectionPoint.Advise(sh, out dwCookie);
                sh.m_dwCookie = dwCookie;
				// The delegate is set only after Advise. Callbacks in between hit the null check
				// in Added and are dropped.
				sh.m_AddedDelegate = handler;
                this.m_aEventSinkHelpers.Add(sh);
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// If the handler was never added, or all helpers are already gone, nothing changes.
		/// </summary>
		public void remove_Added(__TAPIProviders_AddedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                // The list is null before the first add and after the last helper is released.
                if ((this.m_aEventSinkHelpers != null))
				{
                    // cnt counts helpers for both Added and Removed, since they share the list. It
                    // is read before RemoveAt, so cnt == 1 below means the list has just become
                    // empty.
                    int cnt = this.m_aEventSinkHelpers.Count;
                    int i;
                    for (i = 0; (i < cnt); i = (i + 1))
					{
                        __TAPIProviders_SinkHelper sh = ((__TAPIProviders_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        // Matching uses delegate equality, which compares target and method. A
                        // helper created for Removed has a null m_AddedDelegate and is skipped.
                        if (((sh.m_AddedDelegate != null) 
                                    && sh.m_AddedDelegate.Equals(handler)))
						{
                            // The helper leaves the list before Unadvise. Because the loop breaks
                            // right after, the shifted indices are never used.
                            this.m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(sh.m_dwCookie);
                            // Example: after add_Added(h1) and add_Removed(h2), cnt is 2 here when
                            // h1 is removed, so the connection point stays. When h2 is removed
                            // later, cnt is 1 and everything is released.
                            if ((cnt == 1))
							{
                                // This releases the runtime callable wrapper for the connection
                                // point. m_ConnectionPointContainer is kept, so a later add can
                                // call Init again.
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
							}
							// Only the first matching helper is removed, even if the same handler
							// was added more than once.
							break;
						}
					}
				}
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// Works the same as add_Added, except the helper forwards to the Removed delegate. It
		/// shares the same list and connection point.
		/// </summary>
		public void add_Removed(__TAPIProviders_RemovedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_ConnectionPoint == null))
				{
					this.Init();
				}
				__TAPIProviders_SinkHelper sh = new __TAPIProviders_SinkHelper();
                int dwCookie = 0;
				m_ConnectionPoint.Advise(sh, out dwCookie);
                sh.m_dwCookie = dwCookie;
				sh.m_RemovedDelegate = handler;
                this.m_aEventSinkHelpers.Add(sh);
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// Works the same as remove_Added but matches on m_RemovedDelegate. cnt still counts the
		/// helpers of both events.
		/// </summary>
		public void remove_Removed(__TAPIProviders_RemovedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_aEventSinkHelpers != null))
				{
                    int cnt = this.m_aEventSinkHelpers.Count;
                    int i;
                    for (i = 0; (i < cnt); i = (i + 1))
					{
                        __TAPIProviders_SinkHelper sh = ((__TAPIProviders_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sh.m_RemovedDelegate != null) 
                                    && sh.m_RemovedDelegate.Equals(handler)))
						{
                            this.m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(sh.m_dwCookie);
                            if ((cnt == 1))
							{
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
        /// <summary>
        /// The constructor only stores the source. No connection point is looked up until the first
        /// handler is added.
        /// </summary>
        public __TAPIProviders_EventProvider(object eventSource)
		{
            // The cast queries the COM object for IConnectionPointContainer and throws
            // InvalidCastException if eventSource does not implement it.
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(eventSource));
		}
		
        /// <summary>
        /// Sink cleanup is delegated to ReleaseEventSinks.
        /// </summary>
        public void Dispose()
		{
            this.ReleaseEventSinks();
            // Once the sinks are released here, the runtime does not need to run a finalizer for
            // this instance.
            System.GC.SuppressFinalize(this);
		}
	}
	/// <summary>
	/// This sink receives TimeOut callbacks from the timer's connection point and forwards them to
	/// a single handler.
	/// </summary>
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class __APITimer_SinkHelper : __APITimer
	{
        /// <summary>
        /// Set by add_TimeOut after Advise, so it can be null while the first callbacks arrive.
        /// </summary>
        public __APITimer_TimeOutEventHandler m_TimeOutDelegate;
        /// <summary>
        /// Returned by Advise and passed back to Unadvise by remove_TimeOut.
        /// </summary>
        public int m_dwCookie;
        
		
		/// <summary>
		/// When no delegate is set yet, the callback is ignored.
		/// </summary>
		public void TimeOut()
		{
			if ((this.m_TimeOutDelegate != null))
			{
				this.m_TimeOutDelegate();
				return;
			}
		}
		
        /// <summary>
        /// Starts with no cookie and no handler. add_TimeOut fills both in.
        /// </summary>
        internal __APITimer_SinkHelper()
		{
            this.m_dwCookie = 0;
            this.m_TimeOutDelegate = null;
		}
	}
	
    internal sealed partial class __APITimer_EventProvider : __APITimer_Event, System.IDisposable
	{
        /// <summary>
        /// The timer object handed to the constructor. Init queries it whenever the connection
        /// point is null.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// One helper per added TimeOut handler. It is null whenever m_ConnectionPoint is null.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null until the first add_TimeOut, and reset to null when the last handler is removed.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
		/// <summary>
		/// Called under the lock from add_TimeOut only. It finds the connection point by the
		/// interface id below and creates an empty helper list.
		/// </summary>
		private void Init()
		{
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
            // The 16 bytes form the id of the timer's event interface.
            System.Guid tmpGuid = new System.Guid(new byte[]{
                        131, 
                        126, 
                        51, 
                        176, 
                        68, 
                        133, 
                        249, 
                        69, 
                        180, 
                        176, 
                        159, 
                        57, 
                        201, 
                        157, 
                        128, 
                        112});
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpGuid, out tmpConnectionPoint);
            this.m_ConnectionPoint = tmpConnectionPoint;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
		}
		
		/// <summary>
		/// Each call advises a new helper, so a handler added twice is called twice per TimeOut.
		/// </summary>
		public void add_TimeOut(__APITimer_TimeOutEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                // A null connection point means this is the first add, or the first add after
                // everything was released.
                if ((this.m_ConnectionPoint == null))
				{
					this.Init();
				}
				__APITimer_SinkHelper sh = new __APITimer_SinkHelper();
                int dwCookie = 0;
				// If Advise fails, the helper is not added to the list.
				m_ConnectionPoint.Advise(sh, out dwCookie);
                sh.m_dwCookie = dwCookie;
				// Assigned after Advise, so TimeOut checks for null before calling it.
				sh.m_TimeOutDelegate = handler;
                this.m_aEventSinkHelpers.Add(sh);
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// Removes only the first helper whose delegate equals handler. Nothing happens if there is
		/// no match or the list is null.
		/// </summary>
		public void remove_TimeOut(__APITimer_TimeOutEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_aEventSinkHelpers != null))
				{
                    // With a single event, cnt is simply the number of TimeOut handlers before
                    // this removal.
                    int cnt = this.m_aEventSinkHelpers.Count;
                    int i;
                    for (i = 0; (i < cnt); i = (i + 1))
					{
                        __APITimer_SinkHelper sh = ((__APITimer_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sh.m_TimeOutDelegate != null) 
                                    && sh.m_TimeOutDelegate.Equals(handler)))
						{
                            this.m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(sh.m_dwCookie);
                            // cnt == 1 means the removed helper was the last one, so the
                            // connection point is released and the list cleared.
                            if ((cnt == 1))
							{
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
        /// <summary>
        /// The cast asks the COM object for IConnectionPointContainer, and fails with
        /// InvalidCastException if it lacks it.
        /// </summary>
        public __APITimer_EventProvider(object eventSource)
		{
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(eventSource));
		}
		
        /// <summary>
        /// Same cleanup as the other providers: the sinks go through ReleaseEventSinks, then
        /// finalization is suppressed.
        /// </summary>
        public void Dispose()
		{
            this.ReleaseEventSinks();
            System.GC.SuppressFinalize(this);
		}
	}
	/// <summary>
	/// Sink for line events. Each instance forwards either Added or Removed, depending on which
	/// add_* call created it.
	/// </summary>
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class __TAPILines_SinkHelper : __TAPILines
	{
        /// <summary>
        /// Only add_Added sets this. A helper created by add_Removed leaves it null.
        /// </summary>
        public __TAPILines_AddedEventHandler m_AddedDelegate;
        public __TAPILines_RemovedEventHandler m_RemovedDelegate;
        /// <summary>
        /// The Advise cookie, needed by Unadvise in remove_Added or remove_Removed.
        /// </summary>
        public int m_dwCookie;
        
		
		/// <summary>
		/// line is passed by ref through to the handler, so any reassignment flows back to the
		/// caller.
		/// </summary>
		public void Added(ref  TAPILine line)
		{
			if ((this.m_AddedDelegate != null))
			{
				this.m_AddedDelegate(ref line);
				return;
			}
		}
		
		/// <summary>
		/// Ignored by helpers created for Added, because m_RemovedDelegate stays null on them.
		/// </summary>
		public void Removed(ref  TAPILine line)
		{
			if ((this.m_RemovedDelegate != null))
			{
				this.m_RemovedDelegate(ref line);
				return;
			}
		}
		
        /// <summary>
        /// Only the matching provider creates these. The fields start empty.
        /// </summary>
        internal __TAPILines_SinkHelper()
		{
            this.m_dwCookie = 0;
            this.m_AddedDelegate = null;
            this.m_RemovedDelegate = null;
		}
	}
	
    internal sealed partial class __TAPILines_EventProvider : __TAPILines_Event, System.IDisposable
	{
        /// <summary>
        /// The line event source given to the constructor. It is kept so Init can run again.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Shared by the Added and Removed handlers. It is null before the first add and after the
        /// last remove.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null until the first handler is added. Its null state is what makes add_* call Init.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
		/// <summary>
		/// Called under the lock. It finds the line event interface's connection point and starts
		/// an empty helper list.
		/// </summary>
		private void Init()
		{
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
            // The 16 bytes are the id of the line event interface passed to FindConnectionPoint.
            System.Guid tmpGuid = new System.Guid(new byte[]{
                        21, 
                        255, 
                        49, 
                        70, 
                        245, 
                        23, 
                        82, 
                        68, 
                        148, 
                        81, 
                        114, 
                        3, 
                        89, 
                        40, 
                        156, 
                        168});
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpGuid, out tmpConnectionPoint);
            this.m_ConnectionPoint = tmpConnectionPoint;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
		}
		
		/// <summary>
		/// Creates and advises one helper per call, and sets its delegate only after Advise
		/// returns.
		/// </summary>
		public void add_Added(__TAPILines_AddedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                // Init is needed both the first time and after a remove released the connection
                // point.
                if ((this.m_ConnectionPoint == null))
				{
					this.Init();
				}
				__TAPILines_SinkHelper sh = new __TAPILines_SinkHelper();
                int dwCookie = 0;
				m_ConnectionPoint.Advise(sh, out dwCookie);
                sh.m_dwCookie = dwCookie;
				sh.m_AddedDelegate = handler;
                this.m_aEventSinkHelpers.Add(sh);
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// Matches the first helper with an equal m_AddedDelegate, detaches it by cookie, and
		/// releases the connection point if the list becomes empty.
		/// </summary>
		public void remove_Added(__TAPILines_AddedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_aEventSinkHelpers != null))
				{
                    // Counted before RemoveAt and across both events, so line handlers for Removed
                    // keep the connection point alive.
                    int cnt = this.m_aEventSinkHelpers.Count;
                    int i;
                    for (i = 0; (i < cnt); i = (i + 1))
					{
                        __TAPILines_SinkHelper sh = ((__TAPILines_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sh.m_AddedDelegate != null) 
                                    && sh.m_AddedDelegate.Equals(handler)))
						{
                            this.m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(sh.m_dwCookie);
                            if ((cnt == 1))
							{
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// Same steps as add_Added, with the handler stored in m_RemovedDelegate.
		/// </summary>
		public void add_Removed(__TAPILines_RemovedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_ConnectionPoint == null))
				{
					this.Init();
				}
				__TAPILines_SinkHelper sh = new __TAPILines_SinkHelper();
                int dwCookie = 0;
				m_ConnectionPoint.Advise(sh, out dwCookie);
                sh.m_dwCookie = dwCookie;
				sh.m_RemovedDelegate = handler;
                this.m_aEventSinkHelpers.Add(sh);
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// Same steps as remove_Added, matching on m_RemovedDelegate.
		/// </summary>
		public void remove_Removed(__TAPILines_RemovedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_aEventSinkHelpers != null))
				{
                    int cnt = this.m_aEventSinkHelpers.Count;
                    int i;
                    for (i = 0; (i < cnt); i = (i + 1))
					{
                        __TAPILines_SinkHelper sh = ((__TAPILines_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sh.m_RemovedDelegate != null) 
                                    && sh.m_RemovedDelegate.Equals(handler)))
						{
                            this.m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(sh.m_dwCookie);
                            // True only when this was the last helper of either event.
                            if ((cnt == 1))
							{
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
        /// <summary>
        /// The constructor stores the container only. No COM calls happen until the first add.
        /// </summary>
        public __TAPILines_EventProvider(object eventSource)
		{
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(eventSource));
		}
		
        /// <summary>
        /// Cleanup goes through ReleaseEventSinks, then finalization is suppressed.
        /// </summary>
        public void Dispose()
		{
            this.ReleaseEventSinks();
            System.GC.SuppressFinalize(this);
		}
	}
	/// <summary>
	/// Sink for call events. Like the other helpers, it forwards only the delegate that its add_*
	/// call set.
	/// </summary>
	[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class __TAPICalls_SinkHelper : __TAPICalls
	{
        /// <summary>
        /// Non-null only on helpers created by add_Added.
        /// </summary>
        public __TAPICalls_AddedEventHandler m_AddedDelegate;
        public __TAPICalls_RemovedEventHandler m_RemovedDelegate;
        /// <summary>
        /// The Advise cookie used to Unadvise this helper.
        /// </summary>
        public int m_dwCookie;
        
		
		/// <summary>
		/// call is forwarded by ref, so a handler can replace the reference seen by the caller.
		/// </summary>
		public void Added(ref  TAPICall call)
		{
			if ((this.m_AddedDelegate != null))
			{
				this.m_AddedDelegate(ref call);
				return;
			}
		}
		
		/// <summary>
		/// Does nothing on helpers created for Added.
		/// </summary>
		public void Removed(ref  TAPICall call)
		{
			if ((this.m_RemovedDelegate != null))
			{
				this.m_RemovedDelegate(ref call);
				return;
			}
		}
		
        internal __TAPICalls_SinkHelper()
		{
            this.m_dwCookie = 0;
            this.m_AddedDelegate = null;
            this.m_RemovedDelegate = null;
		}
	}
	
    internal sealed partial class __TAPICalls_EventProvider : __TAPICalls_Event, System.IDisposable
	{
        /// <summary>
        /// The call event source. Init queries it for the connection point.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// One entry per added handler, for both call events together. It is null when no handler
        /// is attached.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
		/// <summary>
		/// Runs only when m_ConnectionPoint is null, and always creates a new list along with the
		/// connection point.
		/// </summary>
		private void Init()
		{
            System.Runtime.InteropServices.ComTypes.IConnectionPoint tmpConnectionPoint = null;
            // The 16 bytes are the id of the call event interface.
            System.Guid tmpGuid = new System.Guid(new byte[]{
                        59, 
                        241, 
                        3, 
                        202, 
                        48, 
                        138, 
                        193, 
                        76, 
                        161, 
                        85, 
                        19, 
                        182, 
                        251, 
                        120, 
                        138, 
                        108});
            this.m_ConnectionPointContainer.FindConnectionPoint(ref tmpGuid, out tmpConnectionPoint);
            this.m_ConnectionPoint = tmpConnectionPoint;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
		}
		
		/// <summary>
		/// Every call advises a separate helper. Duplicates are allowed and are removed one at a
		/// time.
		/// </summary>
		public void add_Added(__TAPICalls_AddedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_ConnectionPoint == null))
				{
					this.Init();
				}
				__TAPICalls_SinkHelper sh = new __TAPICalls_SinkHelper();
                int dwCookie = 0;
				m_ConnectionPoint.Advise(sh, out dwCookie);
                sh.m_dwCookie = dwCookie;
				sh.m_AddedDelegate = handler;
                this.m_aEventSinkHelpers.Add(sh);
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		public void remove_Added(__TAPICalls_AddedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_aEventSinkHelpers != null))
				{
                    // cnt includes Removed helpers too, so the connection point survives while any
                    // call handler remains.
                    int cnt = this.m_aEventSinkHelpers.Count;
                    int i;
                    for (i = 0; (i < cnt); i = (i + 1))
					{
                        __TAPICalls_SinkHelper sh = ((__TAPICalls_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sh.m_AddedDelegate != null) 
                                    && sh.m_AddedDelegate.Equals(handler)))
						{
                            this.m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(sh.m_dwCookie);
                            // The list becomes empty after this removal, so the wrapper is
                            // released and the state reset for a later Init.
                            if ((cnt == 1))
							{
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// Same as add_Added, but the helper forwards Removed callbacks.
		/// </summary>
		public void add_Removed(__TAPICalls_RemovedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_ConnectionPoint == null))
				{
					this.Init();
				}
				__TAPICalls_SinkHelper sh = new __TAPICalls_SinkHelper();
                int dwCookie = 0;
				m_ConnectionPoint.Advise(sh, out dwCookie);
                sh.m_dwCookie = dwCookie;
				sh.m_RemovedDelegate = handler;
                this.m_aEventSinkHelpers.Add(sh);
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
		/// <summary>
		/// Same as remove_Added, but matching on m_RemovedDelegate.
		/// </summary>
		public void remove_Removed(__TAPICalls_RemovedEventHandler handler)
		{
            System.Threading.Monitor.Enter(this);
			try
			{
                if ((this.m_aEventSinkHelpers != null))
				{
                    int cnt = this.m_aEventSinkHelpers.Count;
                    int i;
                    for (i = 0; (i < cnt); i = (i + 1))
					{
                        __TAPICalls_SinkHelper sh = ((__TAPICalls_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        if (((sh.m_RemovedDelegate != null) 
                                    && sh.m_RemovedDelegate.Equals(handler)))
						{
                            this.m_aEventSinkHelpers.RemoveAt(i);
							m_ConnectionPoint.Unadvise(sh.m_dwCookie);
                            if ((cnt == 1))
							{
                                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
							}
							break;
						}
					}
				}
			}
			finally
			{
                System.Threading.Monitor.Exit(this);
			}
		}
		
        /// <summary>
        /// Throws InvalidCastException if the COM object does not support
        /// IConnectionPointContainer.
        /// </summary>
        public __TAPICalls_EventProvider(object eventSource)
		{
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(eventSource));
		}
		
        /// <summary>
        /// Releases the sinks through ReleaseEventSinks, then suppresses finalization.
        /// </summary>
        public void Dispose()
		{
            this.ReleaseEventSinks();
            System.GC.SuppressFinalize(this);
		}
	}
	[System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FCanCreate)]
    [System.Runtime.InteropServices.ComSourceInterfacesAttribute("SolsaNor.__APITimer\0\0")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.GuidAttribute("210A6B90-3FE9-48EB-9B35-4B26C87DA277")]
    public partial class APITimerClass : _APITimer, APITimer, __APITimer_Event
	{
        /// <summary>
        /// InternalCall with extern means the runtime routes this call to the COM object.
        /// ObjectToKeepAlive is optional, is passed by ref both ways, and is marshaled as an
        /// IDispatch pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1610809349)]
        public virtual extern void StartTimer([System.Runtime.InteropServices.In] [System.Runtime.InteropServices.Out] [System.Runtime.InteropServices.Optional] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)] ref object ObjectToKeepAlive);

        /// <summary>
        /// Also dispatched to the COM object through its DispId.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(1610809350)]
        public virtual extern void StopTimer();
	}
    /// <summary>
    /// Sequential layout with Pack=4 fixes the field order and alignment to match the native
    /// structure. Reordering, adding or retyping fields changes every offset after them.
    /// </summary>
    [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack=4)]
    [System.Runtime.InteropServices.GuidAttribute("2EA4EDD0-327D-4D74-9A19-47A422A13CA4")]
    public struct LINEFORWARDENTRY_HEADER
	{
        /// <summary>
        /// The enum field takes the size of the enum's underlying type, so that type is part of the
        /// layout.
        /// </summary>
        public eTAPILineForwardMode dwForwardMode;
        public int dwCallerAddressSize;
        public int dwCallerAddressOffset;
        public int dwDestCountryCode;
        public int dwDestAddressSize;
        public int dwDestAddressOffset;
    }
    /// <summary>
    /// Uses the same packing rules as LINEFORWARDENTRY_HEADER. Both fields are 32-bit ints, 8 bytes
    /// in all.
    /// </summary>
    [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Pack=4)]
    [System.Runtime.InteropServices.GuidAttribute("494B07EA-FC43-4095-92CD-AD6D6FF188C7")]
    public struct LINEFORWARDLIST_HEADER
	{
        public int dwTotalSize;
        public int dwNumEntries;
	}
    /// <summary>
    /// A COM collection class whose GetEnumerator lets foreach walk the collection.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("836C33E5-16D2-427B-96F5-47A392E66D8B")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TAPIApplicationsClass : _TAPIApplications, TAPIApplications, System.Collections.IEnumerable
	{
        /// <summary>
        /// DispId -4 is the standard COM id for a collection's new-enumerator member. The custom
        /// marshaler wraps the COM IEnumVARIANT it returns as a .NET IEnumerator.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(-4)]
        [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern System.Collections.IEnumerator GetEnumerator();
	}
}
