/*
 * Turns .NET event subscriptions into COM connection-point subscriptions on a server object that
 * is reached only through a weak reference. Each add_ method finds the connection point through
 * Init the first time it is needed. It then creates a new DatabaseEventsDual_SinkHelper holding
 * just that one delegate, advises it, and keeps it in a list together with its cookie. Each
 * remove_ method finds the first helper whose delegate of that kind equals the argument and
 * unadvises it. If the list held only one helper, it also releases the connection point and sets
 * both fields back to null, so the next add starts over. All add and remove calls lock on the
 * instance, so the list and the connection point change under one lock.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace braraVio.Interop.DbServer
{
    internal sealed partial class DatabaseEventsDual_EventProvider : DatabaseEventsDual_Event, IDisposable
    {
        /// <summary>
        /// The reference is weak, so this provider does not keep the server's container alive. It
        /// is created with trackResurrection false, so Target becomes null once the container has
        /// been collected.
        /// </summary>
        private WeakReference m_wkConnectionPointContainer;

        /// <summary>
        /// Holds one sink helper per successful add, in subscription order, mixing all event kinds.
        /// It is null before the first add and again after the last helper is removed.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// A null value means the connection point is not yet set up or has been released. Each add
        /// checks it to decide whether Init must run, and it is reset to null together with the
        /// helper list.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Asks the container for the connection point of the event interface named by the GUID
        /// below, then starts an empty helper list. Callers run it inside their lock and before any
        /// Advise.
        /// </summary>
        private void Init()
        {
            IConnectionPoint iConnectionPoint = null;
            // The Guid(byte[]) constructor requires exactly 16 bytes; any other length throws
            // ArgumentException.
            Guid riid = new Guid(new byte[]
            {
                8,
                72,
                209,
                98,
                116,
                128,
                83,
                76,
                175,
                112,
                10,
                241,
                17,
                16,
                182,
                235
            });
            ((IConnectionPointContainer)this.m_wkConnectionPointContainer.Target).FindConnectionPoint(ref riid, out iConnectionPoint);
            // The connection point is stored before the list is created. If FindConnectionPoint
            // throws, neither field is assigned, and the next add calls Init again.
            this.m_ConnectionPoint = iConnectionPoint;
            this.m_aEventSinkHelpers = new ArrayList();
        }

        /// <summary>
        /// Subscribes A_1 to the server's Shutdown event; the helper's Shutdown method calls it
        /// with no arguments.
        /// </summary>
        public void add_Shutdown(DatabaseEventsDual_ShutdownEventHandler A_1)
        {
            // Locking on this serializes every add and remove, so Init cannot run twice at once
            // and two threads cannot change the list at the same time.
            lock (this)
            {
                // The connection point is null either on first use or after the last handler was
                // removed. In both cases the list is null too, and Init rebuilds both.
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                // Advise gives the helper to the server and returns the cookie that remove_ later
                // passes to Unadvise. The delegate is assigned only afterwards, so a callback
                // arriving in between finds a null field and the helper skips it.
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_ShutdownDelegate = A_1;
                // The helper is listed only after Advise returns, so an Advise that throws leaves
                // no entry that a later remove would try to unadvise.
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Unsubscribes one registration of A_1. Only the first matching helper is removed, so a
        /// handler added twice needs two removes, and a handler never added leaves everything
        /// untouched.
        /// </summary>
        public void remove_Shutdown(DatabaseEventsDual_ShutdownEventHandler A_1)
        {
            lock (this)
            {
                // The list is null when nothing is subscribed; the call then does nothing.
                if (this.m_aEventSinkHelpers != null)
                {
                    // cookie holds the list length taken before any removal. It bounds the scan
                    // and later tells whether this helper was the last one.
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            // Delegate Equals compares type, target, method and invocation list. A
                            // new delegate built from the same method on the same object therefore
                            // still matches.
                            if (eventSink.m_ShutdownDelegate != null && true & eventSink.m_ShutdownDelegate.Equals(A_1))
                            {
                                // The entry is removed by index, and the loop breaks right after,
                                // so indices that shift because of the removal are never read.
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                // Example: with two helpers listed, cookie is 2 and the connection
                                // point stays. With one helper, cookie is 1, so the list is now
                                // empty and everything is released. The count covers helpers of
                                // every event kind, so subscriptions to other events keep the
                                // connection alive.
                                if (cookie <= 1)
                                {
                                    // Releases the runtime callable wrapper's reference to the
                                    // connection point. Both fields are then nulled, so the next
                                    // add runs Init again.
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to DocumentCreated; the helper passes the handler the Document interface
        /// it receives.
        /// </summary>
        public void add_DocumentCreated(DatabaseEventsDual_DocumentCreatedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                // Every add calls Advise separately, so the server holds one sink per handler and
                // raises the event once per registration.
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_DocumentCreatedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Matches only on the DocumentCreated delegate field. Helpers registered for other events
        /// have this field null and fail the null check.
        /// </summary>
        public void remove_DocumentCreated(DatabaseEventsDual_DocumentCreatedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_DocumentCreatedDelegate != null && true & eventSink.m_DocumentCreatedDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    // The list is nulled together with the connection point, which
                                    // keeps the rule that both are set up and torn down at the
                                    // same time.
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to DocumentOpen, reusing the existing connection point when one is
        /// already set.
        /// </summary>
        public void add_DocumentOpen(DatabaseEventsDual_DocumentOpenEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_DocumentOpenDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Uses the same scan as the other remove methods, keyed on the DocumentOpen delegate
        /// field.
        /// </summary>
        public void remove_DocumentOpen(DatabaseEventsDual_DocumentOpenEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    // Example: the helpers are for DocumentOpen, Progress and DocumentOpen, and
                    // A_1 equals both DocumentOpen delegates. Only index 0 is removed, leaving two
                    // helpers and the connection point in place.
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_DocumentOpenDelegate != null && true & eventSink.m_DocumentOpenDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to DocumentClosed; the helper calls it with the Document the server
        /// passes.
        /// </summary>
        public void add_DocumentClosed(DatabaseEventsDual_DocumentClosedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_DocumentClosedDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// If A_1 matches no helper, the loop runs up to cookie and exits without touching the
        /// connection point.
        /// </summary>
        public void remove_DocumentClosed(DatabaseEventsDual_DocumentClosedEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_DocumentClosedDelegate != null && true & eventSink.m_DocumentClosedDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to DocumentVerb; the handler receives the Document and the
        /// OrgDbStdVerbsEnum value exactly as the server passes them.
        /// </summary>
        public void add_DocumentVerb(DatabaseEventsDual_DocumentVerbEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_DocumentVerbDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Removes the first DocumentVerb registration equal to A_1 and unadvises its sink using
        /// the cookie saved at add time.
        /// </summary>
        public void remove_DocumentVerb(DatabaseEventsDual_DocumentVerbEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_DocumentVerbDelegate != null && true & eventSink.m_DocumentVerbDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to Progress. The helper passes the server's ref bool to the handler as an
        /// out argument, so the handler must assign it, and that value goes back to the server.
        /// </summary>
        public void add_Progress(DatabaseEventsDual_ProgressEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_ProgressDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Removing a Progress handler leaves Progress2 registrations alone, because those are held
        /// in a separate delegate field.
        /// </summary>
        public void remove_Progress(DatabaseEventsDual_ProgressEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_ProgressDelegate != null && true & eventSink.m_ProgressDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to ShutdownWarning; the handler receives the DateTime the server passes.
        /// </summary>
        public void add_ShutdownWarning(DatabaseEventsDual_ShutdownWarningEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_ShutdownWarningDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// The lock stops an add from running between the release of the connection point and the
        /// nulling of the fields.
        /// </summary>
        public void remove_ShutdownWarning(DatabaseEventsDual_ShutdownWarningEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_ShutdownWarningDelegate != null && true & eventSink.m_ShutdownWarningDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to Aborting. The handler gets two ints and must assign the out bool,
        /// which the helper returns to the server through its ref parameter.
        /// </summary>
        public void add_Aborting(DatabaseEventsDual_AbortingEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_AbortingDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Removes the first Aborting registration equal to A_1. The connection point is released
        /// only if this was the only helper of any kind.
        /// </summary>
        public void remove_Aborting(DatabaseEventsDual_AbortingEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_AbortingDelegate != null && true & eventSink.m_AbortingDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to Error, which the server raises with no arguments.
        /// </summary>
        public void add_Error(DatabaseEventsDual_ErrorEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_ErrorDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Removes the first Error registration equal to A_1 and unadvises its sink.
        /// </summary>
        public void remove_Error(DatabaseEventsDual_ErrorEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_ErrorDelegate != null && true & eventSink.m_ErrorDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to SqlStructureConsistency, which also carries no arguments.
        /// </summary>
        public void add_SqlStructureConsistency(DatabaseEventsDual_SqlStructureConsistencyEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_SqlStructureConsistencyDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Removes the first SqlStructureConsistency registration equal to A_1.
        /// </summary>
        public void remove_SqlStructureConsistency(DatabaseEventsDual_SqlStructureConsistencyEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_SqlStructureConsistencyDelegate != null && true & eventSink.m_SqlStructureConsistencyDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to ShutdownEx; the handler receives the int the server passes.
        /// </summary>
        public void add_ShutdownEx(DatabaseEventsDual_ShutdownExEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_ShutdownExDelegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Removes the first ShutdownEx registration equal to A_1; Shutdown registrations use a
        /// different field and are not matched.
        /// </summary>
        public void remove_ShutdownEx(DatabaseEventsDual_ShutdownExEventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_ShutdownExDelegate != null && true & eventSink.m_ShutdownExDelegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes A_1 to Progress2, which works like Progress with an extra string argument;
        /// the handler must again assign the out bool.
        /// </summary>
        public void add_Progress2(DatabaseEventsDual_Progress2EventHandler A_1)
        {
            lock (this)
            {
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                DatabaseEventsDual_SinkHelper dispinterface = new DatabaseEventsDual_SinkHelper();
                int pdwCookie = 0;
                this.m_ConnectionPoint.Advise(dispinterface, out pdwCookie);
                dispinterface.m_dwCookie = pdwCookie;
                dispinterface.m_Progress2Delegate = A_1;
                this.m_aEventSinkHelpers.Add(dispinterface);
            }
        }

        /// <summary>
        /// Removes the first Progress2 registration equal to A_1; when none matches, the helper
        /// list and the connection point stay as they are.
        /// </summary>
        public void remove_Progress2(DatabaseEventsDual_Progress2EventHandler A_1)
        {
            lock (this)
            {
                if (this.m_aEventSinkHelpers != null)
                {
                    int cookie = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (i < cookie)
                    {
                        do
                        {
                            DatabaseEventsDual_SinkHelper eventSink = (DatabaseEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (eventSink.m_Progress2Delegate != null && true & eventSink.m_Progress2Delegate.Equals(A_1))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                if (cookie <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                        }
                        while (i < cookie);
                    }
                }
            }
        }

        /// <summary>
        /// Only stores the container; no connection point is looked up until the first add. The
        /// cast throws InvalidCastException if A_1 does not implement IConnectionPointContainer.
        /// </summary>
        public DatabaseEventsDual_EventProvider(object A_1)
        {
            this.m_wkConnectionPointContainer = new WeakReference((IConnectionPointContainer)A_1, false);
        }

        /// <summary>
        /// Invokes Finalize through reflection on this instance, then suppresses finalization so
        /// the garbage collector does not finalize it again. The helper list and connection point
        /// fields are not touched here.
        /// </summary>
        public void Dispose()
        {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }
}
