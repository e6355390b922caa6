/*
 * Connects a COM event source to .NET delegates. The constructor keeps the source object as an
 * IConnectionPointContainer, and the first add_ call runs Init, which looks up one connection
 * point by a fixed interface id and starts an empty sink list. Each add_ method, under a lock on
 * this instance, creates a new __TAPI_SinkHelper, advises it on that connection point, stores the
 * returned cookie and the caller's delegate in it, and appends it to the list. Each remove_ method
 * scans the list in order for the first sink whose field for that event equals the handler,
 * removes it and unadvises its cookie; if that was the only sink left, the connection point is
 * released and both fields return to null, so the next add_ goes through Init again. Dispose
 * invokes a Finalize method found by reflection and then suppresses finalization.
 */
namespace SolsaNor {
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    
    // event provider helper class
    internal sealed partial class __TAPI_EventProvider : __TAPI_Event, IDisposable {
        
        /// <summary>
        /// Set only by the constructor and read only by Init. The connection point is looked up
        /// from it again every time Init runs, including after a full release when the last sink
        /// was removed.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// One __TAPI_SinkHelper per successful add_ call, kept in subscription order and shared by
        /// every event kind. It is null before the first Init and again after the last sink is
        /// removed. Every remove_ method checks for that null; the add_ methods instead rely on
        /// Init having created the list whenever m_ConnectionPoint was null, because Init and the
        /// full release set or clear the two fields together.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// A single connection point shared by all sinks, whatever event they carry. Null means the
        /// next add_ must run Init first. When the last sink is removed it is released with
        /// Marshal.ReleaseComObject and set back to null.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Called only from add_ methods, inside their lock, and only while m_ConnectionPoint is
        /// null. Running it while sinks are registered would replace the list, and the sinks
        /// already advised would no longer be reachable for Unadvise.
        /// </summary>
        private void Init() {
            // Filled through FindConnectionPoint's out parameter and copied into the field only
            // after the lookup returns. A lookup that throws therefore leaves m_ConnectionPoint
            // null, and the next add_ tries Init again.
            IConnectionPoint tmpConnectionPoint = null;
            Guid tmpGuid;
            // Guid(byte[]) requires exactly 16 bytes and reads its first three fields
            // little-endian. Read in order, these bytes therefore do not spell out the hyphenated
            // text form of the id they build.
            byte[] tmpBytes = new byte[16];
            tmpBytes[0] = ((byte)(151));
            tmpBytes[1] = ((byte)(33));
            tmpBytes[2] = ((byte)(220));
            tmpBytes[3] = ((byte)(44));
            tmpBytes[4] = ((byte)(252));
            tmpBytes[5] = ((byte)(236));
            tmpBytes[6] = ((byte)(233));
            tmpBytes[7] = ((byte)(67));
            tmpBytes[8] = ((byte)(177));
            tmpBytes[9] = ((byte)(48));
            tmpBytes[10] = ((byte)(171));
            tmpBytes[11] = ((byte)(67));
            tmpBytes[12] = ((byte)(210));
            tmpBytes[13] = ((byte)(225));
            tmpBytes[14] = ((byte)(225));
            tmpBytes[15] = ((byte)(233));
            tmpGuid = new System.Guid(tmpBytes);
            // Asks the container for the connection point of the outgoing interface with that id.
            // In the System.Runtime.InteropServices.ComTypes declaration this method returns void,
            // so a failing HRESULT arrives as an exception. That exception leaves the calling add_
            // method after its finally block has released the lock.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmpGuid, out tmpConnectionPoint);
            // Assigned before the list is created, so the list is still null at this point;
            // nothing may use the list until Init completes.
            m_ConnectionPoint = tmpConnectionPoint;
            // Init creates a new empty list each time it runs. Sinks from before a full release
            // are not carried over, because none remain by the time the release happens.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Subscribes handler by giving it its own sink and its own Advise cookie rather than
        /// combining it with earlier handlers. Two add_CallAdded calls with the same delegate
        /// therefore create two sinks, and the source holds two separate subscriptions.
        /// Monitor.Enter on this serializes the call with every other add_ and remove_ on this
        /// instance.
        /// </summary>
        public void add_CallAdded(__TAPI_CallAddedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                // Lazy setup: the connection point is looked up on the first subscription, and
                // again after a full release, but never in the constructor.
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                // This method sets only the cookie and m_CallAddedDelegate on the new sink. The
                // remove_ methods for other events compare only their own field, so they pass over
                // this sink.
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                // Advise hands the sink to the COM source and returns the cookie that Unadvise
                // needs later. If Advise throws, the sink never reaches the list, so there is
                // nothing in the list to undo.
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                // The cookie and the delegate are written only after Advise has returned, so at
                // first the source holds a sink whose fields are not yet filled in.
                pSink.m_dwCookie = dwCookie;
                pSink.m_CallAddedDelegate = handler;
                // Appended at the end of the list. Because remove_ searches from index 0, the
                // earliest of several equal handlers is the first one removed.
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                // Released in finally, so an exception from Init or Advise never leaves this
                // instance locked.
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes at most one sink: the first in the list whose CallAdded delegate equals
        /// handler. If the handler was never added, or the list is null because nothing is
        /// subscribed, the call returns without error.
        /// </summary>
        public void remove_CallAdded(__TAPI_CallAddedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                // Null here means no add_ has completed Init since construction or since the last
                // full release.
                if ((m_aEventSinkHelpers != null)) {
                    // The count is read before any removal. The <= 1 test below therefore asks
                    // whether the list held exactly one sink, which means the sink being removed
                    // is the last.
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    // Guards the do-while loop, which would otherwise read index 0 of an empty
                    // list and throw ArgumentOutOfRangeException.
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            // Sinks from other add_ methods were given no CallAdded delegate, so
                            // the null check steps over them. Example: with the list [LineClosed
                            // sink, CallAdded sink], index 0 is skipped and index 1 is removed.
                            if (((pSink.m_CallAddedDelegate != null) 
                                        && (pSink.m_CallAddedDelegate.Equals(handler) == true))) {
                                // The sink is taken out of the list before Unadvise. If Unadvise
                                // throws, the sink is already gone from the list and its cookie is
                                // no longer reachable from this provider.
                                m_aEventSinkHelpers.RemoveAt(index);
                                // Uses the cookie saved when Advise returned; the connection point
                                // identifies the subscription by that value alone.
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                // Worked case with two sinks, one for CallAdded and one for
                                // LineOpened. Removing the CallAdded sink sees a count of 2, so
                                // the connection point stays. Removing the LineOpened sink later
                                // sees a count of 1, so it releases the connection point and nulls
                                // both fields.
                                if ((numEventSinkHelpers <= 1)) {
                                    // Runs after the final Unadvise, so the connection point is
                                    // still usable for that call. After the release the old
                                    // wrapper must not be used, which is why the field is cleared
                                    // on the next line.
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    // Clearing the list as well keeps the two fields in step. The
                                    // next add_ sees a null connection point, runs Init, and gets
                                    // a new list.
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                // Stops after the first match even if later sinks hold an equal
                                // delegate; each of those needs its own remove_ call.
                                break;
                            }
                            // Advances only past entries that do not match. The loop exits on the
                            // first match, so the indices shifted by RemoveAt are never read.
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                // Exit in finally keeps the lock balanced even when Unadvise or ReleaseComObject
                // throws.
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Same subscription steps as the CallAdded pair, but this one fills m_CallRemovedDelegate.
        /// Since every sink is advised on the one shared connection point, a provider with both
        /// subscriptions holds two cookies on it.
        /// </summary>
        public void add_CallRemoved(__TAPI_CallRemovedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                // Checked while the lock is held, so two threads subscribing at once cannot both
                // run Init and overwrite each other's list.
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_CallRemovedDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Matching uses Delegate.Equals, so two delegates with the same target and method compare
        /// equal even when created separately; a handler can be removed with a newly built delegate
        /// to the same method. A multicast delegate matches only a sink that holds an equal
        /// invocation list.
        /// </summary>
        public void remove_CallRemoved(__TAPI_CallRemovedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            // A null handler never matches, because Equals(null) returns false.
                            // Sinks that were added with a null handler therefore stay subscribed
                            // through this method.
                            if (((pSink.m_CallRemovedDelegate != null) 
                                        && (pSink.m_CallRemovedDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// A null handler is not rejected here. A sink is still created, advised and listed, with a
        /// null DebugLog field.
        /// </summary>
        public void add_DebugLog(__TAPI_DebugLogEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_DebugLogDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Returns silently in two cases: when no sink matches, and when the list has already been
        /// released. The caller cannot tell which of the two happened.
        /// </summary>
        public void remove_DebugLog(__TAPI_DebugLogEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_DebugLogDelegate != null) 
                                        && (pSink.m_DebugLogDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                // With a single DebugLog sink in the list, this branch releases
                                // the connection point. With three sinks of any kinds, removing
                                // one falls through to the plain break and leaves two.
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// If Init succeeds but Advise then throws, the connection point stays set with an empty
        /// list. A remove_ on that empty list does nothing, so that connection point is released
        /// only after some sink is later added and then removed as the last one.
        /// </summary>
        public void add_ErrorReturn(__TAPI_ErrorReturnEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_ErrorReturnDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Scans linearly from the front. Sinks of every event kind share the one list, so the cost
        /// grows with the total number of subscriptions, not just the ErrorReturn ones.
        /// </summary>
        public void remove_ErrorReturn(__TAPI_ErrorReturnEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            // Every entry is a __TAPI_SinkHelper, because the add_ methods of this
                            // class are the only code shown that adds to the list.
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_ErrorReturnDelegate != null) 
                                        && (pSink.m_ErrorReturnDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// The sink joins the shared list in plain subscription order, mixed with every other event
        /// kind. The list is not grouped by event.
        /// </summary>
        public void add_LineAdded(__TAPI_LineAddedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineAddedDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes only a sink created by add_LineAdded. Each remove_ method reads its own delegate
        /// field, so sinks from other subscriptions are never affected here.
        /// </summary>
        public void remove_LineAdded(__TAPI_LineAddedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineAddedDelegate != null) 
                                        && (pSink.m_LineAddedDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                // Cleanup follows the total sink count, not this event. Removing
                                // the last LineAdded sink releases nothing while sinks for other
                                // events remain in the list.
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineClosed. Calling it again with the same handler adds a second
        /// sink rather than failing or replacing the first.
        /// </summary>
        public void add_LineClosed(__TAPI_LineClosedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineClosedDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Worked case with the list [LineClosed A, LineClosed B, LineClosed A]. A first call with
        /// A removes index 0 and leaves [B, A]. A second call with A finds A at index 1 and removes
        /// it; the count it read was 2, so the connection point stays for B.
        /// </summary>
        public void remove_LineClosed(__TAPI_LineClosedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineClosedDelegate != null) 
                                        && (pSink.m_LineClosedDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// The lock is held across Init and Advise, so any other add_ or remove_ on this instance
        /// waits until these COM calls return.
        /// </summary>
        public void add_LineOpened(__TAPI_LineOpenedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineOpenedDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unadvise and the list update both happen under the lock, so other add_ and remove_ calls
        /// on this instance never see a sink that is in the list but already unadvised.
        /// </summary>
        public void remove_LineOpened(__TAPI_LineOpenedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineOpenedDelegate != null) 
                                        && (pSink.m_LineOpenedDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineRemoved. The int cookie from Advise is stored unchanged in
        /// the sink, and it is the only value the matching remove_ method later passes to Unadvise.
        /// </summary>
        public void add_LineRemoved(__TAPI_LineRemovedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineRemovedDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first matching LineRemoved sink. Calling it when nothing is subscribed
        /// is harmless, because the list null check ends the method before the connection point is
        /// touched.
        /// </summary>
        public void remove_LineRemoved(__TAPI_LineRemovedEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineRemovedDelegate != null) 
                                        && (pSink.m_LineRemovedDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Works whether or not other event kinds are already subscribed. If m_ConnectionPoint is
        /// already set, Init is skipped and the new sink joins the existing connection point.
        /// </summary>
        public void add_LineAddressState(__TAPI_LineAddressStateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineAddressStateDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// When the removed sink is the last one, Unadvise runs before ReleaseComObject, so the
        /// final unadvise still goes through a live connection point.
        /// </summary>
        public void remove_LineAddressState(__TAPI_LineAddressStateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineAddressStateDelegate != null) 
                                        && (pSink.m_LineAddressStateDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineAgentSpecific. After a full release this call re-runs Init,
        /// which asks the container for the connection point again.
        /// </summary>
        public void add_LineAgentSpecific(__TAPI_LineAgentSpecificEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineAgentSpecificDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// After a full release both fields are null, so a further remove_ for any event stops at
        /// the list null check and makes no COM call.
        /// </summary>
        public void remove_LineAgentSpecific(__TAPI_LineAgentSpecificEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineAgentSpecificDelegate != null) 
                                        && (pSink.m_LineAgentSpecificDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        public void add_LineAgentStatus(__TAPI_LineAgentStatusEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                // Advise is called on the shared connection point whatever m_aEventSinkHelpers
                // holds. Before this line, Init has run, or an earlier add_ has already set both
                // fields.
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineAgentStatusDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first LineAgentStatus sink whose delegate equals handler. The search
        /// order is insertion order across all event kinds.
        /// </summary>
        public void remove_LineAgentStatus(__TAPI_LineAgentStatusEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineAgentStatusDelegate != null) 
                                        && (pSink.m_LineAgentStatusDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                // The cookie comes from the matched sink, not from handler; two
                                // equal handlers added separately hold different cookies, and only
                                // the first is unadvised here.
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineAppNewCall with its own sink. Nothing in this provider merges
        /// delegates, so the number of subscriptions on the connection point equals the number of
        /// list entries.
        /// </summary>
        public void add_LineAppNewCall(__TAPI_LineAppNewCallEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineAppNewCallDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one LineAppNewCall sink. The count read at the top is used only for the
        /// loop bound and the last-sink test; it is not updated after RemoveAt, because the loop
        /// ends immediately after any removal.
        /// </summary>
        public void remove_LineAppNewCall(__TAPI_LineAppNewCallEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineAppNewCallDelegate != null) 
                                        && (pSink.m_LineAppNewCallDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineCallInfo. An exception from Advise propagates to the caller
        /// and no sink is listed, so no matching remove_ call is needed afterwards.
        /// </summary>
        public void add_LineCallInfo(__TAPI_LineCallInfoEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineCallInfoDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one LineCallInfo sink. The list stays non-null after a removal unless the
        /// removed sink was the only entry.
        /// </summary>
        public void remove_LineCallInfo(__TAPI_LineCallInfoEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineCallInfoDelegate != null) 
                                        && (pSink.m_LineCallInfoDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineCallState. Init runs here only when m_ConnectionPoint is
        /// null, whichever event's add_ method is the first to subscribe.
        /// </summary>
        public void add_LineCallState(__TAPI_LineCallStateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineCallStateDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first matching LineCallState sink. If it was the only entry, the
        /// connection point is released and no other event keeps it alive.
        /// </summary>
        public void remove_LineCallState(__TAPI_LineCallStateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineCallStateDelegate != null) 
                                        && (pSink.m_LineCallStateDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for FastSendCallState in the same shared list. Later removals by
        /// other event kinds shift its index but never change its cookie.
        /// </summary>
        public void add_FastSendCallState(__TAPI_FastSendCallStateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_FastSendCallStateDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one FastSendCallState sink. The delegate field is compared by value, so a
        /// handler that was wrapped in a new delegate instance still matches.
        /// </summary>
        public void remove_FastSendCallState(__TAPI_FastSendCallStateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_FastSendCallStateDelegate != null) 
                                        && (pSink.m_FastSendCallStateDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                // Unadvise is given the stored cookie; if the source rejects it,
                                // the COM exception propagates after the sink has already left the
                                // list.
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineGatherDigits. The sink is listed only after Advise and both
        /// field writes have completed.
        /// </summary>
        public void add_LineGatherDigits(__TAPI_LineGatherDigitsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                // Advise and the list append happen under one lock, so a concurrent remove_ cannot
                // see the sink before it has a cookie.
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineGatherDigitsDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first matching LineGatherDigits sink. With no LineGatherDigits sinks
        /// listed, the loop checks every entry and ends without changing anything.
        /// </summary>
        public void remove_LineGatherDigits(__TAPI_LineGatherDigitsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineGatherDigitsDelegate != null) 
                                        && (pSink.m_LineGatherDigitsDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineGenerate by the same create, advise, record, append sequence;
        /// the order of those four steps is what lets remove_ rely on every listed sink holding a
        /// valid cookie.
        /// </summary>
        public void add_LineGenerate(__TAPI_LineGenerateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineGenerateDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one LineGenerate sink. Example: with the list [CallAdded, LineGenerate],
        /// the loop checks index 0, then finds the match at index 1; the count it read was 2, so
        /// the connection point stays for the CallAdded sink.
        /// </summary>
        public void remove_LineGenerate(__TAPI_LineGenerateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineGenerateDelegate != null) 
                                        && (pSink.m_LineGenerateDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineLineDevState. Reusing a connection point set up by another
        /// event's add_ method avoids a second FindConnectionPoint call.
        /// </summary>
        public void add_LineLineDevState(__TAPI_LineLineDevStateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineLineDevStateDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first matching LineLineDevState sink. A remove_ for a handler that was
        /// added through a different event's method does not match here.
        /// </summary>
        public void remove_LineLineDevState(__TAPI_LineLineDevStateEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineLineDevStateDelegate != null) 
                                        && (pSink.m_LineLineDevStateDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineMonitorDigits with its own cookie, independent of any other
        /// subscription of the same handler.
        /// </summary>
        public void add_LineMonitorDigits(__TAPI_LineMonitorDigitsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineMonitorDigitsDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one LineMonitorDigits sink. Duplicates need one call each, removed in the
        /// order they were added.
        /// </summary>
        public void remove_LineMonitorDigits(__TAPI_LineMonitorDigitsEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineMonitorDigitsDelegate != null) 
                                        && (pSink.m_LineMonitorDigitsDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineMonitorMedia. If this is the first subscription, Init runs
        /// and the connection point lookup happens inside this call, under the lock.
        /// </summary>
        public void add_LineMonitorMedia(__TAPI_LineMonitorMediaEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineMonitorMediaDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one LineMonitorMedia sink. When the list held only that sink, the method
        /// also releases the connection point, so the next add_ of any event does a fresh lookup.
        /// </summary>
        public void remove_LineMonitorMedia(__TAPI_LineMonitorMediaEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineMonitorMediaDelegate != null) 
                                        && (pSink.m_LineMonitorMediaDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                // For the final sink, this Unadvise is the last call made on the
                                // connection point before it is released two lines below.
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineMonitorTone. The sink stays listed, and its cookie stays
        /// advised, until a matching remove_ or a full release.
        /// </summary>
        public void add_LineMonitorTone(__TAPI_LineMonitorToneEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineMonitorToneDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first LineMonitorTone sink whose delegate equals handler. Every sink of
        /// another kind is skipped by the null check on this field.
        /// </summary>
        public void remove_LineMonitorTone(__TAPI_LineMonitorToneEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineMonitorToneDelegate != null) 
                                        && (pSink.m_LineMonitorToneDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for LineDevSpecific. Since every add_ uses the same lock and the same
        /// list, subscriptions from several threads end up in the order they acquired the lock.
        /// </summary>
        public void add_LineDevSpecific(__TAPI_LineDevSpecificEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_LineDevSpecificDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one LineDevSpecific sink. With a list of one matching entry, the method
        /// leaves both fields null and returns.
        /// </summary>
        public void remove_LineDevSpecific(__TAPI_LineDevSpecificEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_LineDevSpecificDelegate != null) 
                                        && (pSink.m_LineDevSpecificDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for RequestDropCall. Nothing checks the handler for duplicates or
        /// null before the COM subscription is made.
        /// </summary>
        public void add_RequestDropCall(__TAPI_RequestDropCallEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_RequestDropCallDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first matching RequestDropCall sink. If the list is empty but not null,
        /// the count guard skips the loop and nothing is released.
        /// </summary>
        public void remove_RequestDropCall(__TAPI_RequestDropCallEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_RequestDropCallDelegate != null) 
                                        && (pSink.m_RequestDropCallDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for RequestMakeCall. Each call costs one Advise on the shared
        /// connection point, and each later remove_ costs one Unadvise.
        /// </summary>
        public void add_RequestMakeCall(__TAPI_RequestMakeCallEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_RequestMakeCallDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one RequestMakeCall sink. The match and the removal both happen under the
        /// lock, so another thread cannot remove the same entry in between.
        /// </summary>
        public void remove_RequestMakeCall(__TAPI_RequestMakeCallEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_RequestMakeCallDelegate != null) 
                                        && (pSink.m_RequestMakeCallDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for RequestMediaCall. The new sink's index is the list count before
        /// the append, and it stays there only until an earlier entry is removed.
        /// </summary>
        public void add_RequestMediaCall(__TAPI_RequestMediaCallEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_RequestMediaCallDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first matching RequestMediaCall sink. If nothing matches, index reaches
        /// the saved count and the loop ends with the list unchanged.
        /// </summary>
        public void remove_RequestMediaCall(__TAPI_RequestMediaCallEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_RequestMediaCallDelegate != null) 
                                        && (pSink.m_RequestMediaCallDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for TAPICallBack. After a full release the previous sinks are gone,
        /// so subscribing again always starts a new list with this sink at index 0.
        /// </summary>
        public void add_TAPICallBack(__TAPI_TAPICallBackEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                // Init has either just run or was skipped because the connection point was already
                // live, so m_ConnectionPoint is set when this line is reached.
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_TAPICallBackDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TAPICallBack sink. The do-while runs at least once only because the
        /// guard above has already ensured at least one entry.
        /// </summary>
        public void remove_TAPICallBack(__TAPI_TAPICallBackEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_TAPICallBackDelegate != null) 
                                        && (pSink.m_TAPICallBackDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes handler for TAPICallBackText with its own sink and cookie on the shared
        /// connection point.
        /// </summary>
        public void add_TAPICallBackText(__TAPI_TAPICallBackTextEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_ConnectionPoint == null)) {
                    Init();
                }
                __TAPI_SinkHelper pSink = new __TAPI_SinkHelper();
                int dwCookie = 0;
                m_ConnectionPoint.Advise(pSink, out dwCookie);
                pSink.m_dwCookie = dwCookie;
                pSink.m_TAPICallBackTextDelegate = handler;
                m_aEventSinkHelpers.Add(pSink);
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first matching TAPICallBackText sink. If that sink was the only entry,
        /// the connection point is released and the next add_ of any kind calls Init again.
        /// </summary>
        public void remove_TAPICallBackText(__TAPI_TAPICallBackTextEventHandler handler) {
            System.Threading.Monitor.Enter(this);
            try {
                if ((m_aEventSinkHelpers != null)) {
                    int numEventSinkHelpers = m_aEventSinkHelpers.Count;
                    int index = 0;
                    if ((0 < numEventSinkHelpers)) {
                        do  {
                            __TAPI_SinkHelper pSink = ((__TAPI_SinkHelper)(m_aEventSinkHelpers[index]));
                            if (((pSink.m_TAPICallBackTextDelegate != null) 
                                        && (pSink.m_TAPICallBackTextDelegate.Equals(handler) == true))) {
                                m_aEventSinkHelpers.RemoveAt(index);
                                // The last sink is unadvised before the release on the next lines,
                                // so the source drops the subscription before the wrapper
                                // reference goes away.
                                m_ConnectionPoint.Unadvise(pSink.m_dwCookie);
                                if ((numEventSinkHelpers <= 1)) {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            index = (index + 1);
                        }
                        while ((index < numEventSinkHelpers));
                    }
                }
            }
            finally {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Only stores the object and makes no COM call. The cast throws InvalidCastException if
        /// objDispatch does not implement IConnectionPointContainer. A null objDispatch is stored
        /// as null, so the first add_ then fails inside Init when FindConnectionPoint is called on
        /// it.
        /// </summary>
        public __TAPI_EventProvider(object objDispatch) {
            m_ConnectionPointContainer = ((IConnectionPointContainer)(objDispatch));
        }
        
        /// <summary>
        /// Runs a Finalize method through reflection and then suppresses finalization, so that work
        /// runs here once instead of again from the finalizer queue. No lock is taken, so it is not
        /// serialized with add_ and remove_ calls.
        /// </summary>
        public void Dispose() {
            // Looks up a non-public instance method named Finalize on the runtime type and invokes
            // it with no arguments. An exception it throws propagates through reflection as a
            // TargetInvocationException.
            this.GetType().GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(this, null);
            // Reached only if the invoked method returns normally. If it throws, finalization is
            // still scheduled for this object.
            System.GC.SuppressFinalize(this);
        }
    }
}
