using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;


namespace braraVio.Interop.DbServer
{
    /// <summary>
    /// One sink object is created for each subscribed handler and advised separately on the
    /// connection point. The engine calls every method of the interface on every advised sink, so
    /// each sink fills in exactly one delegate field and lets calls for the other events fall
    /// through.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class TableEventsDual_SinkHelper : TableEventsDual
    {
        /// <summary>
        /// Cookie handed out by Advise for this sink. remove_* passes it back to Unadvise, so it
        /// must stay as assigned for as long as the sink is advised.
        /// </summary>
        public int m_dwCookie;

        public TableEventsDual_ChangedEventHandler m_ChangedDelegate;

        public TableEventsDual_BeforeWriteEventHandler m_BeforeWriteDelegate;

        public TableEventsDual_BeforeInsertEventHandler m_BeforeInsertDelegate;

        public TableEventsDual_SearchingTextEventHandler m_SearchingTextDelegate;

        public TableEventsDual_ReindexingEventHandler m_ReindexingDelegate;

        public TableEventsDual_ModifyingFieldsEventHandler m_ModifyingFieldsDelegate;

        public TableEventsDual_BeforeDeleteEventHandler m_BeforeDeleteDelegate;

        public TableEventsDual_LookupValueListChangedEventHandler m_LookupValueListChangedDelegate;

        /// <summary>
        /// Only this assembly creates sinks. Every field starts empty and add_* fills in the cookie
        /// and one delegate.
        /// </summary>
        internal TableEventsDual_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_ChangedDelegate = null;
            this.m_BeforeWriteDelegate = null;
            this.m_BeforeInsertDelegate = null;
            this.m_SearchingTextDelegate = null;
            this.m_ReindexingDelegate = null;
            this.m_ModifyingFieldsDelegate = null;
            this.m_BeforeDeleteDelegate = null;
            this.m_LookupValueListChangedDelegate = null;
        }

        public void Changed(OrgDbTableChangedEnum change)
        {
            if (this.m_ChangedDelegate != null)
            {
                this.m_ChangedDelegate(change);
            }
        }

        /// <summary>
        /// cancel goes to the handler by reference, so whatever the handler assigns is what the
        /// engine sees when this returns. With no handler it comes back unchanged.
        /// </summary>
        public void BeforeWrite(ref bool cancel)
        {
            if (this.m_BeforeWriteDelegate != null)
            {
                this.m_BeforeWriteDelegate(ref cancel);
            }
        }

        /// <summary>
        /// Same rule as BeforeWrite. The handler's value of cancel is returned to the engine, and
        /// it is left untouched when no handler is set.
        /// </summary>
        public void BeforeInsert(ref bool cancel)
        {
            if (this.m_BeforeInsertDelegate != null)
            {
                this.m_BeforeInsertDelegate(ref cancel);
            }
        }

        /// <summary>
        /// The handler gets the search text and the same by-reference cancel flag. Both are passed
        /// on as received.
        /// </summary>
        public void SearchingText(string text, ref bool cancel)
        {
            if (this.m_SearchingTextDelegate != null)
            {
                this.m_SearchingTextDelegate(text, ref cancel);
            }
        }

        public void Reindexing(Index index, bool value)
        {
            if (this.m_ReindexingDelegate != null)
            {
                this.m_ReindexingDelegate(index, value);
            }
        }

        public void ModifyingFields(bool value)
        {
            if (this.m_ModifyingFieldsDelegate != null)
            {
                this.m_ModifyingFieldsDelegate(value);
            }
        }

        /// <summary>
        /// As with BeforeWrite, the handler's assignment to cancel is what the engine gets back.
        /// </summary>
        public void BeforeDelete(ref bool cancel)
        {
            if (this.m_BeforeDeleteDelegate != null)
            {
                this.m_BeforeDeleteDelegate(ref cancel);
            }
        }

        public void LookupValueListChanged(Field field)
        {
            if (this.m_LookupValueListChangedDelegate != null)
            {
                this.m_LookupValueListChangedDelegate(field);
            }
        }
    }

    internal sealed partial class TableEventsDual_EventProvider : TableEventsDual_Event, IDisposable
    {
        /// <summary>
        /// Weak so this provider does not keep the COM object alive. The target must still be alive
        /// whenever Init runs. Otherwise Target is null and FindConnectionPoint throws.
        /// </summary>
        private WeakReference m_wkConnectionPointContainer;

#pragma warning disable 0169
        /// <summary>
        /// Null until the first handler of any event is added, and null again after the last one is
        /// removed. add_* tests m_ConnectionPoint while remove_* tests this list, and both are set
        /// in Init and cleared in the same place.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;

        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
#pragma warning restore 0169

        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint connectionPoint = null;
            // Interface ID of the outgoing table event interface. The bytes must stay exactly as
            // they are, or FindConnectionPoint asks for a different interface and fails if the
            // container does not expose it.
            Guid guid = new Guid(new byte[16] {
                245,
                189,
                23,
                88,
                166,
                242,
                163,
                78,
                151,
                184,
                130,
                16,
                63,
                154,
                30,
                33
            });
            ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)this.m_wkConnectionPointContainer.Target)
                .FindConnectionPoint(ref guid, out connectionPoint);
            this.m_ConnectionPoint = connectionPoint;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Each call advises a new sink, even for a handler already added. Adding the same handler
        /// twice makes it run twice per event and needs two removes.
        /// </summary>
        public void add_Changed(TableEventsDual_ChangedEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                // The flag lets the finally block release the lock only if it was actually taken.
                // The lock is the provider itself, so adds and removes on one provider never
                // interleave.
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    // The connection point is fetched on the first subscription. It is fetched
                    // again after the last removal has released it.
                    this.Init();
                }
                TableEventsDual_SinkHelper tableEventsDual_SinkHelper = new TableEventsDual_SinkHelper();
                int cookie = 0;
                // The sink is advised before its cookie and handler are stored, so an event
                // arriving in between finds no delegate and does nothing. If Advise throws, the
                // sink never reaches the list.
                this.m_ConnectionPoint.Advise(tableEventsDual_SinkHelper, out cookie);
                tableEventsDual_SinkHelper.m_dwCookie = cookie;
                tableEventsDual_SinkHelper.m_ChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(tableEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Removes only the first sink whose Changed delegate equals the handler, meaning the same
        /// method on the same target. A handler that was never added, or a provider with no
        /// subscriptions, leaves everything unchanged.
        /// </summary>
        public void remove_Changed(TableEventsDual_ChangedEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    // Count is read before RemoveAt, so count <= 1 means the sink just removed was
                    // the last one on this provider, whatever event it served.
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            TableEventsDual_SinkHelper tableEventsDual_SinkHelper = (TableEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (tableEventsDual_SinkHelper.m_ChangedDelegate != null && tableEventsDual_SinkHelper.m_ChangedDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(tableEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    // With no sinks left, the connection point is released and
                                    // both fields are reset so the next add runs Init again. The
                                    // released reference must not be touched after this line.
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same steps as add_Changed, storing the handler in the BeforeWrite field. The list is
        /// shared by all events, so this sink counts toward the total that remove_* checks.
        /// </summary>
        public void add_BeforeWrite(TableEventsDual_BeforeWriteEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                TableEventsDual_SinkHelper tableEventsDual_SinkHelper = new TableEventsDual_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(tableEventsDual_SinkHelper, out cookie);
                tableEventsDual_SinkHelper.m_dwCookie = cookie;
                tableEventsDual_SinkHelper.m_BeforeWriteDelegate = handler;
                this.m_aEventSinkHelpers.Add(tableEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Matches only BeforeWrite delegates. Removing the last sink of any event still releases
        /// the connection point.
        /// </summary>
        public void remove_BeforeWrite(TableEventsDual_BeforeWriteEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            TableEventsDual_SinkHelper tableEventsDual_SinkHelper = (TableEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (tableEventsDual_SinkHelper.m_BeforeWriteDelegate != null && tableEventsDual_SinkHelper.m_BeforeWriteDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(tableEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same steps as add_Changed for BeforeInsert. Each call advises another sink.
        /// </summary>
        public void add_BeforeInsert(TableEventsDual_BeforeInsertEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                TableEventsDual_SinkHelper tableEventsDual_SinkHelper = new TableEventsDual_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(tableEventsDual_SinkHelper, out cookie);
                tableEventsDual_SinkHelper.m_dwCookie = cookie;
                tableEventsDual_SinkHelper.m_BeforeInsertDelegate = handler;
                this.m_aEventSinkHelpers.Add(tableEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Matches only BeforeInsert delegates, and takes out the first match only.
        /// </summary>
        public void remove_BeforeInsert(TableEventsDual_BeforeInsertEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            TableEventsDual_SinkHelper tableEventsDual_SinkHelper = (TableEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (tableEventsDual_SinkHelper.m_BeforeInsertDelegate != null && tableEventsDual_SinkHelper.m_BeforeInsertDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(tableEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same steps as add_Changed for SearchingText.
        /// </summary>
        public void add_SearchingText(TableEventsDual_SearchingTextEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                TableEventsDual_SinkHelper tableEventsDual_SinkHelper = new TableEventsDual_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(tableEventsDual_SinkHelper, out cookie);
                tableEventsDual_SinkHelper.m_dwCookie = cookie;
                tableEventsDual_SinkHelper.m_SearchingTextDelegate = handler;
                this.m_aEventSinkHelpers.Add(tableEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Matches only SearchingText delegates. With nothing subscribed it does nothing.
        /// </summary>
        public void remove_SearchingText(TableEventsDual_SearchingTextEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            TableEventsDual_SinkHelper tableEventsDual_SinkHelper = (TableEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (tableEventsDual_SinkHelper.m_SearchingTextDelegate != null && tableEventsDual_SinkHelper.m_SearchingTextDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(tableEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same steps as add_Changed for Reindexing.
        /// </summary>
        public void add_Reindexing(TableEventsDual_ReindexingEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                TableEventsDual_SinkHelper tableEventsDual_SinkHelper = new TableEventsDual_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(tableEventsDual_SinkHelper, out cookie);
                tableEventsDual_SinkHelper.m_dwCookie = cookie;
                tableEventsDual_SinkHelper.m_ReindexingDelegate = handler;
                this.m_aEventSinkHelpers.Add(tableEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Matches only Reindexing delegates, and takes out the first match only.
        /// </summary>
        public void remove_Reindexing(TableEventsDual_ReindexingEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            TableEventsDual_SinkHelper tableEventsDual_SinkHelper = (TableEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (tableEventsDual_SinkHelper.m_ReindexingDelegate != null && tableEventsDual_SinkHelper.m_ReindexingDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(tableEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same steps as add_Changed for ModifyingFields.
        /// </summary>
        public void add_ModifyingFields(TableEventsDual_ModifyingFieldsEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                TableEventsDual_SinkHelper tableEventsDual_SinkHelper = new TableEventsDual_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(tableEventsDual_SinkHelper, out cookie);
                tableEventsDual_SinkHelper.m_dwCookie = cookie;
                tableEventsDual_SinkHelper.m_ModifyingFieldsDelegate = handler;
                this.m_aEventSinkHelpers.Add(tableEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Matches only ModifyingFields delegates. The last removal of any kind releases the
        /// connection point.
        /// </summary>
        public void remove_ModifyingFields(TableEventsDual_ModifyingFieldsEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            TableEventsDual_SinkHelper tableEventsDual_SinkHelper = (TableEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (tableEventsDual_SinkHelper.m_ModifyingFieldsDelegate != null && tableEventsDual_SinkHelper.m_ModifyingFieldsDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(tableEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same steps as add_Changed for BeforeDelete.
        /// </summary>
        public void add_BeforeDelete(TableEventsDual_BeforeDeleteEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                TableEventsDual_SinkHelper tableEventsDual_SinkHelper = new TableEventsDual_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(tableEventsDual_SinkHelper, out cookie);
                tableEventsDual_SinkHelper.m_dwCookie = cookie;
                tableEventsDual_SinkHelper.m_BeforeDeleteDelegate = handler;
                this.m_aEventSinkHelpers.Add(tableEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Matches only BeforeDelete delegates, and takes out the first match only.
        /// </summary>
        public void remove_BeforeDelete(TableEventsDual_BeforeDeleteEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            TableEventsDual_SinkHelper tableEventsDual_SinkHelper = (TableEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (tableEventsDual_SinkHelper.m_BeforeDeleteDelegate != null && tableEventsDual_SinkHelper.m_BeforeDeleteDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(tableEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same steps as add_Changed for LookupValueListChanged.
        /// </summary>
        public void add_LookupValueListChanged(TableEventsDual_LookupValueListChangedEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                TableEventsDual_SinkHelper tableEventsDual_SinkHelper = new TableEventsDual_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(tableEventsDual_SinkHelper, out cookie);
                tableEventsDual_SinkHelper.m_dwCookie = cookie;
                tableEventsDual_SinkHelper.m_LookupValueListChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(tableEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Matches only LookupValueListChanged delegates. With nothing subscribed it does nothing.
        /// </summary>
        public void remove_LookupValueListChanged(TableEventsDual_LookupValueListChangedEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            TableEventsDual_SinkHelper tableEventsDual_SinkHelper = (TableEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (tableEventsDual_SinkHelper.m_LookupValueListChangedDelegate != null && tableEventsDual_SinkHelper.m_LookupValueListChangedDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(tableEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        public TableEventsDual_EventProvider(object container)
        {
            // The cast checks the object as soon as the provider is constructed, so anything that
            // is not a connection point container throws InvalidCastException here rather than at
            // the first subscription. false: the weak reference is not tracked through
            // finalization.
            this.m_wkConnectionPointContainer = new WeakReference(
                (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container, false);
        }

        public void Dispose()
        {
            // Runs Finalize directly, then stops the garbage collector from calling it a second
            // time.
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Sink for the dispatch-only variable event interface. It has a single event, so one delegate
    /// field is enough.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class PersistVarEventsDisp_SinkHelper : PersistVarEventsDisp
    {
        public int m_dwCookie;

        public PersistVarEventsDisp_ChangedEventHandler m_ChangedDelegate;

        internal PersistVarEventsDisp_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_ChangedDelegate = null;
        }

        public void Changed()
        {
            if (this.m_ChangedDelegate != null)
            {
                this.m_ChangedDelegate();
            }
        }
    }

    internal sealed partial class PersistVarEventsDisp_EventProvider : PersistVarEventsDisp_Event, IDisposable
    {
        private WeakReference m_wkConnectionPointContainer;

#pragma warning disable 0169
        private System.Collections.ArrayList m_aEventSinkHelpers;

        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
#pragma warning restore 0169

        /// <summary>
        /// Same lazy lookup as the table provider, but for its own interface ID. A handler added
        /// through this provider cannot be removed through the dual one.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint connectionPoint = null;
            // The bytes must stay exactly as they are, or a different connection point is
            // requested.
            Guid guid = new Guid(new byte[16] {
                122,
                77,
                235,
                234,
                102,
                219,
                175,
                79,
                162,
                113,
                13,
                166,
                194,
                72,
                105,
                117
            });
            ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)this.m_wkConnectionPointContainer.Target)
                .FindConnectionPoint(ref guid, out connectionPoint);
            this.m_ConnectionPoint = connectionPoint;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Same pattern as the table add_Changed. Each call advises a fresh sink and appends it to
        /// the list.
        /// </summary>
        public void add_Changed(PersistVarEventsDisp_ChangedEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                PersistVarEventsDisp_SinkHelper persistVarEventsDisp_SinkHelper = new PersistVarEventsDisp_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(persistVarEventsDisp_SinkHelper, out cookie);
                persistVarEventsDisp_SinkHelper.m_dwCookie = cookie;
                persistVarEventsDisp_SinkHelper.m_ChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(persistVarEventsDisp_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Removes the first matching sink. Removing the last one releases the connection point and
        /// resets both fields.
        /// </summary>
        public void remove_Changed(PersistVarEventsDisp_ChangedEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            PersistVarEventsDisp_SinkHelper persistVarEventsDisp_SinkHelper = (PersistVarEventsDisp_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (persistVarEventsDisp_SinkHelper.m_ChangedDelegate != null && persistVarEventsDisp_SinkHelper.m_ChangedDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(persistVarEventsDisp_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        public PersistVarEventsDisp_EventProvider(object container)
        {
            this.m_wkConnectionPointContainer = new WeakReference(
                (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container, false);
        }

        public void Dispose()
        {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Sink for the dual variable event interface. It is kept apart from the dispatch sink because
    /// each is advised on a different connection point.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class PersistVarEventsDual_SinkHelper : PersistVarEventsDual
    {
        public int m_dwCookie;

        public PersistVarEventsDual_ChangedEventHandler m_ChangedDelegate;

        internal PersistVarEventsDual_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_ChangedDelegate = null;
        }

        public void Changed()
        {
            if (this.m_ChangedDelegate != null)
            {
                this.m_ChangedDelegate();
            }
        }
    }

    internal sealed partial class PersistVarEventsDual_EventProvider : PersistVarEventsDual_Event, IDisposable
    {
        private WeakReference m_wkConnectionPointContainer;

#pragma warning disable 0169
        private System.Collections.ArrayList m_aEventSinkHelpers;

        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
#pragma warning restore 0169

        /// <summary>
        /// Looks up the dual interface's connection point. The container must still be alive when
        /// the first handler is added.
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint connectionPoint = null;
            // The bytes must stay exactly as they are, or a different connection point is
            // requested.
            Guid guid = new Guid(new byte[16] {
                131,
                90,
                128,
                205,
                90,
                111,
                21,
                74,
                171,
                133,
                212,
                89,
                20,
                163,
                122,
                194
            });
            ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)this.m_wkConnectionPointContainer.Target)
                .FindConnectionPoint(ref guid, out connectionPoint);
            this.m_ConnectionPoint = connectionPoint;
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        /// <summary>
        /// Same pattern as the other add methods. Adding a handler twice creates two sinks.
        /// </summary>
        public void add_Changed(PersistVarEventsDual_ChangedEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_ConnectionPoint == null)
                {
                    this.Init();
                }
                PersistVarEventsDual_SinkHelper persistVarEventsDual_SinkHelper = new PersistVarEventsDual_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(persistVarEventsDual_SinkHelper, out cookie);
                persistVarEventsDual_SinkHelper.m_dwCookie = cookie;
                persistVarEventsDual_SinkHelper.m_ChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(persistVarEventsDual_SinkHelper);
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        /// <summary>
        /// Same pattern as the other remove methods. It takes out only the first match, and the
        /// last removal releases the connection point.
        /// </summary>
        public void remove_Changed(PersistVarEventsDual_ChangedEventHandler handler)
        {
            bool flag = default(bool);
            try
            {
                Monitor.Enter(this, ref flag);
                if (this.m_aEventSinkHelpers != null)
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    int i = 0;
                    if (0 < count)
                    {
                        while (true)
                        {
                            PersistVarEventsDual_SinkHelper persistVarEventsDual_SinkHelper = (PersistVarEventsDual_SinkHelper)this.m_aEventSinkHelpers[i];
                            if (persistVarEventsDual_SinkHelper.m_ChangedDelegate != null && persistVarEventsDual_SinkHelper.m_ChangedDelegate.Equals(handler))
                            {
                                this.m_aEventSinkHelpers.RemoveAt(i);
                                this.m_ConnectionPoint.Unadvise(persistVarEventsDual_SinkHelper.m_dwCookie);
                                if (count <= 1)
                                {
                                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                                    this.m_ConnectionPoint = null;
                                    this.m_aEventSinkHelpers = null;
                                    break;
                                }
                                break;
                            }
                            i++;
                            if (i >= count)
                            {
                                break;
                            }
                        }
                    }
                }
            }
            finally
            {
                if (flag)
                {
                    Monitor.Exit(this);
                }
            }
        }

        public PersistVarEventsDual_EventProvider(object container)
        {
            this.m_wkConnectionPointContainer = new WeakReference(
                (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container, false);
        }

        public void Dispose()
        {
            typeof(object).GetMethod("Finalize", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(this, null);
            GC.SuppressFinalize(this);
        }
    }

#if !ORGDB_STANDIN
    /// <summary>
    /// The Guid is the class ID the runtime uses to create the engine object. Method bodies live in
    /// the COM object, not here.
    /// </summary>
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("FF23EA69-0749-42C1-AEA2-657FF6DDD6EE")]
    public class AccessClass : _Access, Access
    {
        /// <summary>
        /// The runtime forwards these calls to the COM object. Each DispId must match the engine's
        /// type library, or the call reaches a different member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743809)]
        public virtual extern void BeginRead();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743810)]
        public virtual extern void EndRead();

        /// <summary>
        /// Marked restricted and hidden, so type browsers and macro languages do not offer it. The
        /// overload with the lock flag is at the end of the class.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743811)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        public virtual extern void BeginTransaction1();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743812)]
        public virtual extern void Commit();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743813)]
        public virtual extern void Rollback();

        /// <summary>
        /// Callers that leave out bLockNow pass false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743816)]
        public virtual extern void BeginTransaction([In] bool bLockNow = false);
    }
#endif
}
