/*
 * Bridges a COM server's outgoing event interface to .NET delegates. The provider wraps an object
 * that must implement IConnectionPointContainer and finds its connection point lazily, on the
 * first handler subscription. Each add_ call builds a new sink helper holding just that handler,
 * advises it on the connection point and keeps it in a list with its cookie. An event from the
 * server reaches each advised sink, and each sink forwards only to the one delegate it holds. A
 * remove_ call unadvises the first sink whose delegate of that kind equals the handler; when the
 * last sink goes, the connection point is released so the next add starts over.
 */
#pragma warning disable CS1591

namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// Sink object handed to IConnectionPoint.Advise; it implements the event interface, so the
    /// server calls its methods directly. The provider sets exactly one delegate field per helper,
    /// so a helper answers one event kind and silently swallows calls for all the others. Because
    /// one helper exists per subscribed handler, an event is dispatched once per matching helper.
    /// Subscribing the same handler twice creates two helpers and runs it twice per event.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class DatabaseEventsDisp_SinkHelper : braraVio.Interop.DbServer.DatabaseEventsDisp
    {
        /// <summary>
        /// Only one of these twelve delegate fields is set on a given helper, by the matching add_
        /// method right after Advise; the remove_ methods scan this same field to find the helper
        /// to drop. They are public so the provider can assign them without accessors.
        /// </summary>
        public braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownEventHandler m_ShutdownDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentCreatedEventHandler m_DocumentCreatedDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentOpenEventHandler m_DocumentOpenDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentClosedEventHandler m_DocumentClosedDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentVerbEventHandler m_DocumentVerbDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_ProgressEventHandler m_ProgressDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownWarningEventHandler m_ShutdownWarningDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_AbortingEventHandler m_AbortingDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_ErrorEventHandler m_ErrorDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_SqlStructureConsistencyEventHandler m_SqlStructureConsistencyDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownExEventHandler m_ShutdownExDelegate;
        public braraVio.Interop.DbServer.DatabaseEventsDisp_Progress2EventHandler m_Progress2Delegate;
        /// <summary>
        /// Cookie returned by Advise for this helper's connection; remove_ passes it back to
        /// Unadvise. It stays 0 until Advise succeeds and is written only after the call returns.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Forwards a Shutdown call from the server to the handler, if this helper holds one; with
        /// no Shutdown handler the call returns at once and the server sees a normal return.
        /// </summary>
        public void Shutdown()
        {
            if (this.m_ShutdownDelegate != null)
            {
                this.m_ShutdownDelegate.Invoke();
                return;
            }
        }

        /// <summary>
        /// The Document argument is passed to the handler as received from the server, without any
        /// check or conversion here.
        /// </summary>
        public void DocumentCreated(braraVio.Interop.DbServer.Document A_1)
        {
            if (this.m_DocumentCreatedDelegate != null)
            {
                this.m_DocumentCreatedDelegate.Invoke(A_1);
                return;
            }
        }

        /// <summary>
        /// Same forwarding pattern as DocumentCreated; a helper created for another event kind has
        /// a null field here and drops the call.
        /// </summary>
        public void DocumentOpen(braraVio.Interop.DbServer.Document A_1)
        {
            if (this.m_DocumentOpenDelegate != null)
            {
                this.m_DocumentOpenDelegate.Invoke(A_1);
                return;
            }
        }

        /// <summary>
        /// Forwards a document-closed notification; the handler receives the same Document wrapper
        /// the server supplied.
        /// </summary>
        public void DocumentClosed(braraVio.Interop.DbServer.Document A_1)
        {
            if (this.m_DocumentClosedDelegate != null)
            {
                this.m_DocumentClosedDelegate.Invoke(A_1);
                return;
            }
        }

        /// <summary>
        /// Passes the document and the verb value through unchanged, so the handler sees whatever
        /// enum value the server sent, including values with no named member.
        /// </summary>
        public void DocumentVerb(braraVio.Interop.DbServer.Document A_1, braraVio.Interop.DbServer.OrgDbStdVerbsEnum A_2)
        {
            if (this.m_DocumentVerbDelegate != null)
            {
                this.m_DocumentVerbDelegate.Invoke(A_1, A_2);
                return;
            }
        }

        /// <summary>
        /// The last parameter is a ref flag the server reads back after the call. The delegate
        /// takes it as out, so the handler cannot see the incoming value but must assign one before
        /// returning, and that value is what the server receives. With no handler the flag returns
        /// to the server as it was passed in.
        /// </summary>
        public void Progress(braraVio.Interop.DbServer.OrgDbProgressEnum A_1, double A_2, System.DateTime A_3, object A_4, ref bool A_5)
        {
            if (this.m_ProgressDelegate != null)
            {
                // Passing the ref parameter as out writes the handler's result straight into the
                // server's flag, with no copy step in between.
                this.m_ProgressDelegate.Invoke(A_1, A_2, A_3, A_4, out A_5);
                return;
            }
        }

        /// <summary>
        /// Forwards the server's timestamp argument to the handler unchanged.
        /// </summary>
        public void ShutdownWarning(System.DateTime A_1)
        {
            if (this.m_ShutdownWarningDelegate != null)
            {
                this.m_ShutdownWarningDelegate.Invoke(A_1);
                return;
            }
        }

        /// <summary>
        /// The two ints go to the handler as received; as with Progress, the ref flag is returned
        /// to the server with the value the handler assigns, or unchanged when no Aborting handler
        /// is set.
        /// </summary>
        public void Aborting(int A_1, int A_2, ref bool A_3)
        {
            if (this.m_AbortingDelegate != null)
            {
                this.m_AbortingDelegate.Invoke(A_1, A_2, out A_3);
                return;
            }
        }

        /// <summary>
        /// Parameterless notification; only the helper created by add_Error reacts, every other
        /// helper returns immediately.
        /// </summary>
        public void Error()
        {
            if (this.m_ErrorDelegate != null)
            {
                this.m_ErrorDelegate.Invoke();
                return;
            }
        }

        /// <summary>
        /// Parameterless like Error; the handler gets no details from this call and must query
        /// elsewhere for them.
        /// </summary>
        public void SqlStructureConsistency()
        {
            if (this.m_SqlStructureConsistencyDelegate != null)
            {
                this.m_SqlStructureConsistencyDelegate.Invoke();
                return;
            }
        }

        /// <summary>
        /// Passes a single int from the server to the handler unchanged.
        /// </summary>
        public void ShutdownEx(int A_1)
        {
            if (this.m_ShutdownExDelegate != null)
            {
                this.m_ShutdownExDelegate.Invoke(A_1);
                return;
            }
        }

        /// <summary>
        /// Like Progress but with an extra string argument; the final ref flag again flows back to
        /// the server through the handler's out parameter, or stays as passed when no Progress2
        /// handler is set.
        /// </summary>
        public void Progress2(braraVio.Interop.DbServer.OrgDbProgressEnum A_1, string A_2, double A_3, System.DateTime A_4, object A_5, ref bool A_6)
        {
            if (this.m_Progress2Delegate != null)
            {
                this.m_Progress2Delegate.Invoke(A_1, A_2, A_3, A_4, A_5, out A_6);
                return;
            }
        }

        /// <summary>
        /// Internal so only code in this assembly, such as the provider's add_ methods, can create
        /// helpers. The explicit assignments match the defaults the runtime already gives fields,
        /// so a new helper starts with cookie 0 and no handler.
        /// </summary>
        internal DatabaseEventsDisp_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_ShutdownDelegate = null;
            this.m_DocumentCreatedDelegate = null;
            this.m_DocumentOpenDelegate = null;
            this.m_DocumentClosedDelegate = null;
            this.m_DocumentVerbDelegate = null;
            this.m_ProgressDelegate = null;
            this.m_ShutdownWarningDelegate = null;
            this.m_AbortingDelegate = null;
            this.m_ErrorDelegate = null;
            this.m_SqlStructureConsistencyDelegate = null;
            this.m_ShutdownExDelegate = null;
            this.m_Progress2Delegate = null;
        }
    }

    internal sealed partial class DatabaseEventsDisp_EventProvider
        : global::braraVio.Interop.DbServer.DatabaseEventsDisp_Event, global::System.IDisposable
    {
        /// <summary>
        /// Held weakly so the provider does not keep the COM object alive; Init reads it through
        /// Target only when the connection point is first needed.
        /// </summary>
        private WeakReference m_wkConnectionPointContainer;

        /// <summary>
        /// One entry per live subscription, each a DatabaseEventsDisp_SinkHelper. It is created in
        /// Init and set back to null when the last helper is removed, so null means no
        /// subscriptions and no connection point.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// Null until the first add_ call and again after the last remove_; every add_ method tests
        /// this field to decide whether Init must run first.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Looks up the connection point for the event interface and starts an empty helper list.
        /// Callers run it only under the provider's lock and only while m_ConnectionPoint is null,
        /// so it runs once per subscription cycle.
        /// </summary>
        private void Init()
        {
            IConnectionPoint connectionPoint;
            global::System.Guid eventsInterfaceId;
            connectionPoint = null;
            // Interface identifier of the event interface, passed to FindConnectionPoint; it must
            // match the outgoing interface the server exposes or no connection point is returned.
            eventsInterfaceId = new System.Guid(new byte[] { 57, 91, 126, 170, 117, 7, 20, 73, 130, 124, 203, 174, 44, 182, 213, 217 });
            ((IConnectionPointContainer)this.m_wkConnectionPointContainer.Target).FindConnectionPoint(ref eventsInterfaceId, out connectionPoint);
            // Stored before the list is created; if FindConnectionPoint throws, neither field
            // changes and the next add_ call tries Init again.
            this.m_ConnectionPoint = connectionPoint;
            // A fresh list each cycle, so helpers from a cycle that ended with the last remove_
            // are never mixed into the new one.
            this.m_aEventSinkHelpers = new global::System.Collections.ArrayList();
        }

        /// <summary>
        /// Subscribes a Shutdown handler. Under the lock it makes sure a connection point exists,
        /// creates a new helper, advises it, records the cookie, stores the handler and appends the
        /// helper to the list. The handler is not checked for null: a null handler still creates an
        /// advised helper whose Shutdown calls do nothing, and remove_Shutdown can never match it.
        /// </summary>
        public void add_Shutdown(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownEventHandler A_1)
        {
            // Set by Monitor.Enter only once the lock is actually held, so the finally block never
            // exits a lock this thread did not take, even if an exception interrupts Enter.
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                // Lazy start: the first subscription, or the first after the list was emptied,
                // must locate the connection point before Advise can be called.
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                // A new helper per handler, so each subscription gets its own cookie and can be
                // unadvised on its own.
                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                // If Advise throws, the exception leaves this method before the helper is added to
                // the list, so the list only ever holds advised helpers; the lock is still
                // released by the finally block.
                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // The handler is assigned after Advise returns, so an event the server raises
                // during Advise reaches a helper with a null field and is dropped.
                sinkHelper.m_ShutdownDelegate = A_1;
                // Adding after a successful Advise keeps list order equal to subscription order,
                // which is the order remove_ searches.
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                // Releases the lock whether the body finished or threw.
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Unsubscribes one Shutdown handler. It scans helpers in subscription order, and for the
        /// first whose Shutdown delegate equals the handler it removes it from the list and
        /// unadvises its cookie; later duplicates stay. If nothing matches, or nothing was ever
        /// added, nothing changes. Removing the only remaining helper also releases the connection
        /// point and clears both fields.
        /// </summary>
        public void remove_Shutdown(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                // Null when no handler of any kind is subscribed, so removal is then a no-op.
                if (this.m_aEventSinkHelpers != null)
                {
                    // Captured once before the loop; it is safe only because the loop breaks right
                    // after a removal and never reads past the shortened list.
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    // Skips the loop when the list exists but is empty; that state is never left
                    // by these methods, since removing the last helper nulls the list.
                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            // Delegate.Equals compares target and method, so a handler built again
                            // from the same instance method still matches. Helpers created for
                            // other event kinds have a null field here and are skipped. The 0/1
                            // masked with 255 is just the boolean result.
                            if (sinkHelper.m_ShutdownDelegate != null && ((((Delegate)sinkHelper.m_ShutdownDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                // Removed from the list before Unadvise; if Unadvise throws, the
                                // helper is already out of the list and is not retried by a later
                                // call.
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                // Ends the server's calls into this helper; the cookie is the one
                                // stored by the matching add_ method.
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                // count is the size before removal. For example, with 3 helpers
                                // count is 3, so 2 remain and the connection point stays; with 1
                                // helper count is 1 and the code below tears everything down.
                                if (count > 1)
                                {
                                    break;
                                }

                                // Runs only after the last helper was unadvised, so no connection
                                // depends on the connection point when its runtime callable
                                // wrapper reference is released.
                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                // Nulling this makes the next add_ call run Init again and obtain
                                // a new connection point.
                                this.m_ConnectionPoint = null;
                                // Nulling the list makes every remove_ method a no-op until the
                                // next add_ recreates it.
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            // Only reached when the helper at this index did not match; after a
                            // match the loop always breaks.
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Same subscription sequence as add_Shutdown, for DocumentCreated handlers. Each handler
        /// of any kind shares the single connection point, so for example a Shutdown handler plus
        /// two DocumentCreated handlers give three advised helpers on one connection point.
        /// </summary>
        public void add_DocumentCreated(global::braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentCreatedEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                // One Advise per handler: the server gets a separate connection for every
                // subscription.
                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Only this field is set, so this helper reacts to DocumentCreated and ignores
                // every other event the server raises on it.
                sinkHelper.m_DocumentCreatedDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first helper whose DocumentCreated delegate equals the handler. Helpers of
        /// other kinds are passed over, so this cannot remove a Shutdown subscription even if the
        /// same method was registered for both.
        /// </summary>
        public void remove_DocumentCreated(global::braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentCreatedEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            // For example, with helpers [Shutdown h1, DocumentCreated h2] and A_1
                            // equal to h2, index 0 is skipped because its DocumentCreated field is
                            // null, and index 1 matches.
                            if (sinkHelper.m_DocumentCreatedDelegate != null && ((((Delegate)sinkHelper.m_DocumentCreatedDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                // In the example above count is 2, so one helper remains and the
                                // connection point is kept.
                                if (count > 1)
                                {
                                    break;
                                }

                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes a DocumentOpen handler with the same lazy Init, Advise, then record steps as
        /// the other add_ methods; all of them lock on this provider, so adds and removes of
        /// different kinds never interleave.
        /// </summary>
        public void add_DocumentOpen(global::braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentOpenEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Stored after the cookie, so a helper in the list always has both its cookie and
                // its handler set.
                sinkHelper.m_DocumentOpenDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes one DocumentOpen subscription. If the same handler was added twice, two calls
        /// are needed to remove both, and the connection point is released only by the call that
        /// removes the final helper of any kind.
        /// </summary>
        public void remove_DocumentOpen(global::braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentOpenEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            // Equality, not reference identity, is used, so a new delegate
                            // instance wrapping the same method and target still removes the
                            // earlier subscription.
                            if (sinkHelper.m_DocumentOpenDelegate != null && ((((Delegate)sinkHelper.m_DocumentOpenDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count > 1)
                                {
                                    break;
                                }

                                // Reached only when this helper was the sole entry; for example,
                                // with a single DocumentOpen subscription, removing it releases
                                // the connection point even though the COM object itself stays
                                // referenced only weakly.
                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes a DocumentClosed handler; Init runs here only if no helper of any kind is
        /// currently subscribed.
        /// </summary>
        public void add_DocumentClosed(global::braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentClosedEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                // The out cookie is written by Advise; the local starts at 0 and stays 0 only if
                // Advise throws, in which case it is never used.
                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_DocumentClosedDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Unsubscribes one DocumentClosed handler by the same first-match scan; a handler that was
        /// never added leaves the list, the cookies and the connection point unchanged.
        /// </summary>
        public void remove_DocumentClosed(global::braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentClosedEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            if (sinkHelper.m_DocumentClosedDelegate != null && ((((Delegate)sinkHelper.m_DocumentClosedDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                // The cookie identifies the exact connection to drop, so other
                                // helpers advised with the same handler keep receiving events.
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count > 1)
                                {
                                    break;
                                }

                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes a DocumentVerb handler; the handler later receives both the document and the
        /// verb value on each call to this helper.
        /// </summary>
        public void add_DocumentVerb(global::braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentVerbEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Sets only the verb delegate; the same helper still receives DocumentOpen,
                // Progress and all other calls but drops them.
                sinkHelper.m_DocumentVerbDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first DocumentVerb subscription equal to the handler, unadvising it and, if
        /// it was the last helper, releasing the connection point.
        /// </summary>
        public void remove_DocumentVerb(global::braraVio.Interop.DbServer.DatabaseEventsDisp_DocumentVerbEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            if (sinkHelper.m_DocumentVerbDelegate != null && ((((Delegate)sinkHelper.m_DocumentVerbDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                // count includes the helper just removed, so count > 1 means at
                                // least one subscription of some kind is still advised.
                                if (count > 1)
                                {
                                    break;
                                }

                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes a Progress handler. The handler must assign its out flag on each call, since
        /// that value is what the server reads back.
        /// </summary>
        public void add_Progress(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ProgressEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Only this helper answers Progress calls for this handler; with two Progress
                // handlers, the server calls two helpers and each reports its own flag.
                sinkHelper.m_ProgressDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first Progress subscription equal to the handler; its helper stops returning
        /// flags to the server as soon as Unadvise completes.
        /// </summary>
        public void remove_Progress(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ProgressEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            // The stored delegate is compared with Equals, so a multicast handler
                            // matches only a delegate with the same invocation list.
                            if (sinkHelper.m_ProgressDelegate != null && ((((Delegate)sinkHelper.m_ProgressDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count > 1)
                                {
                                    break;
                                }

                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes a ShutdownWarning handler following the lazy Init and Advise sequence shared
        /// by all add_ methods.
        /// </summary>
        public void add_ShutdownWarning(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownWarningEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                // Called while holding the provider's lock, so a concurrent remove_ cannot release
                // the connection point during this Advise.
                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_ShutdownWarningDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first ShutdownWarning subscription equal to the handler.
        /// </summary>
        public void remove_ShutdownWarning(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownWarningEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            if (sinkHelper.m_ShutdownWarningDelegate != null && ((((Delegate)sinkHelper.m_ShutdownWarningDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                // Unadvised while still under the lock, so no add_ on another
                                // thread can observe the list and connection point out of step.
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count > 1)
                                {
                                    break;
                                }

                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes an Aborting handler; as with Progress, each handler assigns the ref flag
        /// returned to the server.
        /// </summary>
        public void add_Aborting(global::braraVio.Interop.DbServer.DatabaseEventsDisp_AbortingEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Set after the cookie, in the same order as every other add_ method.
                sinkHelper.m_AbortingDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first Aborting subscription equal to the handler; after this the server no
        /// longer calls its helper, so that handler's flag no longer reaches the server.
        /// </summary>
        public void remove_Aborting(global::braraVio.Interop.DbServer.DatabaseEventsDisp_AbortingEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            if (sinkHelper.m_AbortingDelegate != null && ((((Delegate)sinkHelper.m_AbortingDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count > 1)
                                {
                                    break;
                                }

                                // Releases the runtime callable wrapper for the connection point
                                // once no helper is advised.
                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes an Error handler with the shared lazy Init and Advise sequence.
        /// </summary>
        public void add_Error(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ErrorEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // The only delegate set on this helper; Error calls to helpers made by other add_
                // methods are dropped.
                sinkHelper.m_ErrorDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first Error subscription equal to the handler, releasing the connection
        /// point if it was the last helper of any kind.
        /// </summary>
        public void remove_Error(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ErrorEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            if (sinkHelper.m_ErrorDelegate != null && ((((Delegate)sinkHelper.m_ErrorDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                // Example: helpers [Error e1] only, remove e1: count is 1, so the
                                // connection point is released and both fields become null.
                                if (count > 1)
                                {
                                    break;
                                }

                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes a SqlStructureConsistency handler with the same sequence as the other add_
        /// methods.
        /// </summary>
        public void add_SqlStructureConsistency(global::braraVio.Interop.DbServer.DatabaseEventsDisp_SqlStructureConsistencyEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Stored on a helper that was already advised, so this field can be read by the
                // server's call at any moment after this line.
                sinkHelper.m_SqlStructureConsistencyDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first SqlStructureConsistency subscription equal to the handler.
        /// </summary>
        public void remove_SqlStructureConsistency(global::braraVio.Interop.DbServer.DatabaseEventsDisp_SqlStructureConsistencyEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            // Helpers without this delegate are skipped via the null check before
                            // Equals is called.
                            if (sinkHelper.m_SqlStructureConsistencyDelegate != null && ((((Delegate)sinkHelper.m_SqlStructureConsistencyDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count > 1)
                                {
                                    break;
                                }

                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes a ShutdownEx handler; the int the server sends reaches the handler unchanged.
        /// </summary>
        public void add_ShutdownEx(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownExEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Only this helper's ShutdownEx calls invoke the handler; its Shutdown calls are
                // separate and go nowhere unless a Shutdown handler was added.
                sinkHelper.m_ShutdownExDelegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first ShutdownEx subscription equal to the handler.
        /// </summary>
        public void remove_ShutdownEx(global::braraVio.Interop.DbServer.DatabaseEventsDisp_ShutdownExEventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            if (sinkHelper.m_ShutdownExDelegate != null && ((((Delegate)sinkHelper.m_ShutdownExDelegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count > 1)
                                {
                                    break;
                                }

                                // As in every remove_ method, releasing happens only after
                                // Unadvise of the final helper, never while another helper is
                                // connected.
                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Subscribes a Progress2 handler; like Progress, the handler assigns the flag returned to
        /// the server on each call.
        /// </summary>
        public void add_Progress2(global::braraVio.Interop.DbServer.DatabaseEventsDisp_Progress2EventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }

                DatabaseEventsDisp_SinkHelper sinkHelper = new global::braraVio.Interop.DbServer.DatabaseEventsDisp_SinkHelper();

                int cookie = 0;

                this.m_ConnectionPoint.Advise((object)sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                // Progress and Progress2 are distinct fields, so subscribing to one does not
                // deliver the other.
                sinkHelper.m_Progress2Delegate = A_1;
                this.m_aEventSinkHelpers.Add((object)sinkHelper);
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// Removes the first Progress2 subscription equal to the handler.
        /// </summary>
        public void remove_Progress2(global::braraVio.Interop.DbServer.DatabaseEventsDisp_Progress2EventHandler A_1)
        {
            bool lockTaken = false;
            try
            {
                global::System.Threading.Monitor.Enter((object)this, ref lockTaken);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;

                    int index = 0;

                    if (0 < count)
                    {
                        do
                        {
                            DatabaseEventsDisp_SinkHelper sinkHelper = (DatabaseEventsDisp_SinkHelper)this.m_aEventSinkHelpers[index];
                            // Same first-match rule as the other remove_ methods; with duplicates,
                            // the earliest subscription goes first.
                            if (sinkHelper.m_Progress2Delegate != null && ((((Delegate)sinkHelper.m_Progress2Delegate).Equals((object)A_1) ? 1 : 0) & 255) != 0)
                            {
                                this.m_aEventSinkHelpers.RemoveAt(index);
                                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                                if (count > 1)
                                {
                                    break;
                                }

                                Marshal.ReleaseComObject((object)this.m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                // After this, the next add_ of any kind recreates the list and
                                // calls Init.
                                this.m_aEventSinkHelpers = null;
                                break;
                            }
                            index++;
                        }
                        while (index < count);
                    }
                }
            }
            finally
            {
                if (lockTaken)
                {
                    global::System.Threading.Monitor.Exit((object)this);
                }
            }
        }

        /// <summary>
        /// The argument must implement IConnectionPointContainer; the cast throws
        /// InvalidCastException otherwise, before any field is set. Nothing touches the connection
        /// point here; that waits for the first add_ call.
        /// </summary>
        public DatabaseEventsDisp_EventProvider(object A_1)
        {
            // trackResurrection false: the weak reference stops tracking the object once it is
            // finalized.
            this.m_wkConnectionPointContainer = new WeakReference((object)(IConnectionPointContainer)A_1, false);
        }

        /// <summary>
        /// Runs the object's Finalize method through reflection; Invoke on a virtual method
        /// dispatches to the most derived override. It then stops the runtime from finalizing this
        /// instance again.
        /// </summary>
        public void Dispose()
        {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(this, null);
            // Without this, the garbage collector would later run the same finalization a second
            // time.
            global::System.GC.SuppressFinalize((object)this);
        }
    }
}
