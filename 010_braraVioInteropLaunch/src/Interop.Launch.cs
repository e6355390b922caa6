/*
 * Lets .NET code subscribe to a COM object's FileOpenError notifications through its connection
 * points. There are two parallel sets: one for an IDispatch-based source interface and one for an
 * IUnknown-based one. Each event provider holds a weak reference to the connection-point container
 * and finds the connection point on the first add. It then advises one sink helper per handler and
 * keeps that sink's cookie. When the COM source calls a sink, the sink forwards to its delegate
 * and returns the delegate's retry answer. Removing the last sink releases the connection point,
 * so a later add starts over.
 */
#pragma warning disable 1591

namespace braraVio.Interop.Launch
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// Hidden from type-library browsers and exposing no class interface, so COM sees only the
    /// LaunchEventsDisp interface this sink implements.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class LaunchEventsDisp_SinkHelper : LaunchEventsDisp
    {
        
        /// <summary>
        /// The single handler this sink forwards to; remove_FileOpenError finds a sink by comparing
        /// against this delegate.
        /// </summary>
        public LaunchEventsDisp_FileOpenErrorEventHandler m_FileOpenErrorDelegate;

        /// <summary>
        /// Cookie returned by Advise, later passed to Unadvise to disconnect exactly this sink.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// The handler sets pbRetry through its out parameter; with no handler, pbRetry keeps the
        /// value passed in, which is false when the call comes from the interface method below.
        /// </summary>
        public void FileOpenError(string bstrFileName, int hResult, ref bool pbRetry)
        {
            LaunchEventsDisp_FileOpenErrorEventHandler eventMulticaster = this.m_FileOpenErrorDelegate;
            if (eventMulticaster != null)
            {
                eventMulticaster(bstrFileName, hResult, out pbRetry);
                return;
            }
        }

        /// <summary>
        /// Entry point for the COM source. pbRetry is assigned false first because an out parameter
        /// must be set before return, so a sink without a handler answers false.
        /// </summary>
        void LaunchEventsDisp.FileOpenError(string bstrFileName, int hResult, out bool pbRetry)
        {
            pbRetry = false;
            this.FileOpenError(bstrFileName, hResult, ref pbRetry);
        }
        
        /// <summary>
        /// Both fields start empty; add_FileOpenError fills them right after Advise succeeds.
        /// </summary>
        internal LaunchEventsDisp_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_FileOpenErrorDelegate = null;
        }
    }

    internal sealed partial class LaunchEventsDisp_EventProvider : LaunchEventsDisp_Event, System.IDisposable
    {

        /// <summary>
        /// Weak, so this provider does not keep the COM container alive; resurrection is not
        /// tracked.
        /// </summary>
        private System.WeakReference m_wkConnectionPointContainer;

        /// <summary>
        /// Advised sinks in add order; null before the first add and after the last remove.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Null until Init runs and again after the last sink is removed; add_FileOpenError uses
        /// this null check to decide when to initialise.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPointLoc = null;
            // Interface ID of the source interface. The lookup below goes through the weak
            // reference, so if the container was collected, Target is null and the call throws
            // before any field is set.
            System.Guid aguid = new System.Guid(new byte[] {
                        63, 
                        114, 
                        58, 
                        250, 
                        249, 
                        224, 
                        116, 
                        66, 
                        189, 
                        124, 
                        46, 
                        119, 
                        112, 
                        41, 
                        12, 
                        215});
            ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(this.m_wkConnectionPointContainer.Target)).FindConnectionPoint(ref aguid, out m_ConnectionPointLoc);
            this.m_ConnectionPoint = m_ConnectionPointLoc;
            // A fresh list on each initialisation, because remove_FileOpenError nulls it together
            // with the connection point.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
            return;
        }

        /// <summary>
        /// Every call advises a new sink, even for a handler already added; adding the same handler
        /// twice gives two callbacks per event and needs two removes.
        /// </summary>
        public void add_FileOpenError(LaunchEventsDisp_FileOpenErrorEventHandler handler)
        {
            LaunchEventsDisp_SinkHelper sinkHelper;
            int cookie;
            object lockTarget = this;
            // Locks on the provider instance, so adds and removes on one provider run one at a
            // time.
            System.Threading.Monitor.Enter(lockTarget);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                sinkHelper = new LaunchEventsDisp_SinkHelper();
                cookie = 0;
                // Advise runs before the handler is stored and the sink is listed; if it throws,
                // the list is unchanged, though an Init done earlier in this call stays in place.
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_FileOpenErrorDelegate = handler;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(lockTarget);
            }
            return;
        }
        
        /// <summary>
        /// Removes only the first sink whose delegate equals handler (same target and method); a
        /// null or unmatched handler leaves everything unchanged.
        /// </summary>
        public void remove_FileOpenError(LaunchEventsDisp_FileOpenErrorEventHandler handler)
        {
            int aEventSinkHelpersCount;
            int i;
            LaunchEventsDisp_SinkHelper sinkHelper;
            bool _Res;
            object lockTarget = this;
            System.Threading.Monitor.Enter(lockTarget);
            try
            {
                // Null when nothing was added or the last sink was already removed, so there is
                // nothing to do.
                if ((this.m_aEventSinkHelpers != null))
                {
                    // Taken before any removal; it tells whether the matched sink is the only one.
                    aEventSinkHelpersCount = this.m_aEventSinkHelpers.Count;
                    for (i = 0; (i < aEventSinkHelpersCount); i = (i + 1))
                    {
                        sinkHelper = 
                                ((LaunchEventsDisp_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        _Res = object.Equals(sinkHelper.m_FileOpenErrorDelegate, handler);
                        if ((_Res && (sinkHelper.m_FileOpenErrorDelegate != null)))
                        {
                            // The loop breaks right after RemoveAt, so the shifted indexes are
                            // never read.
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Example: with sinks for A and B, removing A sees a count of 2 and
                            // stops here, keeping the connection point; removing B then sees 1 and
                            // falls through to release it.
                            if ((aEventSinkHelpersCount > 1))
                            {
                                break;
                            }
                            // Last sink gone: release the connection point and null both fields,
                            // so the next add calls Init again.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(lockTarget);
            }
            return;
        }

        /// <summary>
        /// The cast throws InvalidCastException here if the object is not a connection-point
        /// container; no connection point is looked up until the first add.
        /// </summary>
        public LaunchEventsDisp_EventProvider(object connectionPointContainer)
        {
            this.m_wkConnectionPointContainer = new System.WeakReference(((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(connectionPointContainer)), false);
            return;
        }
        
        public void Dispose()
        {
            // Invoking Object.Finalize through reflection dispatches virtually, so this instance's
            // finalizer override runs if one exists; SuppressFinalize then stops the garbage
            // collector from running it again.
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }
    
    
    /// <summary>
    /// Same forwarding sink as LaunchEventsDisp_SinkHelper, for the IUnknown-based LaunchEventsDual
    /// interface.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class LaunchEventsDual_SinkHelper : LaunchEventsDual
    {
        
        public LaunchEventsDual_FileOpenErrorEventHandler m_FileOpenErrorDelegate;

        public int m_dwCookie;
        
        public void FileOpenError(string bstrFileName, int hResult, ref bool pbRetry)
        {
            LaunchEventsDual_FileOpenErrorEventHandler eventMulticaster = this.m_FileOpenErrorDelegate;
            if (eventMulticaster != null)
            {
                eventMulticaster(bstrFileName, hResult, out pbRetry);
                return;
            }
        }

        void LaunchEventsDual.FileOpenError(string bstrFileName, int hResult, out bool pbRetry)
        {
            // Starts false so a sink without a handler still assigns the out parameter.
            pbRetry = false;
            this.FileOpenError(bstrFileName, hResult, ref pbRetry);
        }
        
        internal LaunchEventsDual_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_FileOpenErrorDelegate = null;
        }
    }

    internal sealed partial class LaunchEventsDual_EventProvider : LaunchEventsDual_Event, System.IDisposable
    {

        private System.WeakReference m_wkConnectionPointContainer;

        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Same lazy lookup as the Disp provider with this interface's ID, and it also runs only
        /// under the lock in add_FileOpenError.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPointLoc = null;
            System.Guid aguid = new System.Guid(new byte[] {
                        110, 
                        238, 
                        169, 
                        212, 
                        244, 
                        209, 
                        89, 
                        66, 
                        132, 
                        222, 
                        49, 
                        173, 
                        146, 
                        194, 
                        22, 
                        210});
            ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(this.m_wkConnectionPointContainer.Target)).FindConnectionPoint(ref aguid, out m_ConnectionPointLoc);
            this.m_ConnectionPoint = m_ConnectionPointLoc;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
            return;
        }

        /// <summary>
        /// Each call advises a separate sink, exactly as the Disp provider's add does.
        /// </summary>
        public void add_FileOpenError(LaunchEventsDual_FileOpenErrorEventHandler handler)
        {
            LaunchEventsDual_SinkHelper sinkHelper;
            int cookie;
            object lockTarget = this;
            System.Threading.Monitor.Enter(lockTarget);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                sinkHelper = new LaunchEventsDual_SinkHelper();
                cookie = 0;
                this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_FileOpenErrorDelegate = handler;
                this.m_aEventSinkHelpers.Add(sinkHelper);
            }
            finally
            {
                System.Threading.Monitor.Exit(lockTarget);
            }
            return;
        }
        
        /// <summary>
        /// Same first-match removal as the Disp provider; the connection point is released only
        /// when the removed sink was the only one left.
        /// </summary>
        public void remove_FileOpenError(LaunchEventsDual_FileOpenErrorEventHandler handler)
        {
            int aEventSinkHelpersCount;
            int i;
            LaunchEventsDual_SinkHelper sinkHelper;
            bool _Res;
            object lockTarget = this;
            System.Threading.Monitor.Enter(lockTarget);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    aEventSinkHelpersCount = this.m_aEventSinkHelpers.Count;
                    for (i = 0; (i < aEventSinkHelpersCount); i = (i + 1))
                    {
                        sinkHelper = 
                                ((LaunchEventsDual_SinkHelper)(this.m_aEventSinkHelpers[i]));
                        _Res = object.Equals(sinkHelper.m_FileOpenErrorDelegate, handler);
                        if ((_Res && (sinkHelper.m_FileOpenErrorDelegate != null)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(i);
                            this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if ((aEventSinkHelpersCount > 1))
                            {
                                break;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            break;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(lockTarget);
            }
            return;
        }

        public LaunchEventsDual_EventProvider(object connectionPointContainer)
        {
            this.m_wkConnectionPointContainer = new System.WeakReference(((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(connectionPointContainer)), false);
            return;
        }
        
        public void Dispose()
        {
            // Same reflective finalizer call followed by SuppressFinalize as the Disp provider.
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            System.GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Dispatch-only source interface; the COM source reaches FileOpenError through IDispatch using
    /// DispId 1.
    /// </summary>
    [ComImport]
    [Guid("FA3A723F-E0F9-4274-BD7C-2E7770290CD7")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface LaunchEventsDisp
    {
        
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
        void FileOpenError([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In] int hResult, out bool pbRetry);
    }

    /// <summary>
    /// IUnknown-based counterpart that the COM source calls through the vtable rather than
    /// IDispatch; FOleAutomation marks it as using automation-compatible types.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeLibType((TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FOleAutomation))]
    [Guid("D4A9EE6E-D1F4-4259-84DE-31AD92C216D2")]
    public interface LaunchEventsDual
    {
        
        /// <summary>
        /// bstrFileName arrives as a BSTR, and pbRetry is written back to the COM caller through
        /// the out parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void FileOpenError([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In] int hResult, out bool pbRetry);
    }
}

#pragma warning restore 1591
