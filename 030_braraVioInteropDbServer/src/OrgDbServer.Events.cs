// The .NET event interfaces of the OrgDb server's source interfaces and the parser's event
// delegates. Where this part's event providers implement an interface through add_/remove_
// methods, the interface declares those methods; where they declare events, it declares events.
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Runtime.InteropServices;
    /// <summary>
    /// ComEventInterface ties this interface to DatabaseEventsDisp and its event provider. A call
    /// to an add_ method goes to that provider, which connects to the COM source interface. Because
    /// these are plain methods rather than events, C# calls add_X(handler) instead of using `+=`.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(DatabaseEventsDisp), typeof(DatabaseEventsDisp_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface DatabaseEventsDisp_Event
    {
        /// <summary>
        /// Each add_ has a matching remove_. A handler stays connected until remove_ is called with
        /// the same delegate.
        /// </summary>
        void add_Shutdown(DatabaseEventsDisp_ShutdownEventHandler A_1);
        void remove_Shutdown(DatabaseEventsDisp_ShutdownEventHandler A_1);
        void add_DocumentCreated(DatabaseEventsDisp_DocumentCreatedEventHandler A_1);
        void remove_DocumentCreated(DatabaseEventsDisp_DocumentCreatedEventHandler A_1);
        void add_DocumentOpen(DatabaseEventsDisp_DocumentOpenEventHandler A_1);
        void remove_DocumentOpen(DatabaseEventsDisp_DocumentOpenEventHandler A_1);
        void add_DocumentClosed(DatabaseEventsDisp_DocumentClosedEventHandler A_1);
        void remove_DocumentClosed(DatabaseEventsDisp_DocumentClosedEventHandler A_1);
        void add_DocumentVerb(DatabaseEventsDisp_DocumentVerbEventHandler A_1);
        void remove_DocumentVerb(DatabaseEventsDisp_DocumentVerbEventHandler A_1);
        void add_Progress(DatabaseEventsDisp_ProgressEventHandler A_1);
        void remove_Progress(DatabaseEventsDisp_ProgressEventHandler A_1);
        void add_ShutdownWarning(DatabaseEventsDisp_ShutdownWarningEventHandler A_1);
        void remove_ShutdownWarning(DatabaseEventsDisp_ShutdownWarningEventHandler A_1);
        void add_Aborting(DatabaseEventsDisp_AbortingEventHandler A_1);
        void remove_Aborting(DatabaseEventsDisp_AbortingEventHandler A_1);
        void add_Error(DatabaseEventsDisp_ErrorEventHandler A_1);
        void remove_Error(DatabaseEventsDisp_ErrorEventHandler A_1);
        void add_SqlStructureConsistency(DatabaseEventsDisp_SqlStructureConsistencyEventHandler A_1);
        void remove_SqlStructureConsistency(DatabaseEventsDisp_SqlStructureConsistencyEventHandler A_1);
        void add_ShutdownEx(DatabaseEventsDisp_ShutdownExEventHandler A_1);
        void remove_ShutdownEx(DatabaseEventsDisp_ShutdownExEventHandler A_1);
        /// <summary>
        /// Progress2 and ShutdownEx have their own delegate types, distinct from those of Progress
        /// and Shutdown, so a handler registered for one is not called through the other.
        /// </summary>
        void add_Progress2(DatabaseEventsDisp_Progress2EventHandler A_1);
        void remove_Progress2(DatabaseEventsDisp_Progress2EventHandler A_1);
    }

    /// <summary>
    /// The Dual family mirrors the Disp family event for event, but its delegate types are
    /// separate. A Disp handler cannot be passed to a Dual add_ method, even when the signatures
    /// match.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(DatabaseEventsDual), typeof(DatabaseEventsDual_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface DatabaseEventsDual_Event
    {
        void add_Shutdown(DatabaseEventsDual_ShutdownEventHandler A_1);
        void remove_Shutdown(DatabaseEventsDual_ShutdownEventHandler A_1);
        void add_DocumentCreated(DatabaseEventsDual_DocumentCreatedEventHandler A_1);
        void remove_DocumentCreated(DatabaseEventsDual_DocumentCreatedEventHandler A_1);
        void add_DocumentOpen(DatabaseEventsDual_DocumentOpenEventHandler A_1);
        void remove_DocumentOpen(DatabaseEventsDual_DocumentOpenEventHandler A_1);
        void add_DocumentClosed(DatabaseEventsDual_DocumentClosedEventHandler A_1);
        void remove_DocumentClosed(DatabaseEventsDual_DocumentClosedEventHandler A_1);
        void add_DocumentVerb(DatabaseEventsDual_DocumentVerbEventHandler A_1);
        void remove_DocumentVerb(DatabaseEventsDual_DocumentVerbEventHandler A_1);
        void add_Progress(DatabaseEventsDual_ProgressEventHandler A_1);
        void remove_Progress(DatabaseEventsDual_ProgressEventHandler A_1);
        void add_ShutdownWarning(DatabaseEventsDual_ShutdownWarningEventHandler A_1);
        void remove_ShutdownWarning(DatabaseEventsDual_ShutdownWarningEventHandler A_1);
        void add_Aborting(DatabaseEventsDual_AbortingEventHandler A_1);
        void remove_Aborting(DatabaseEventsDual_AbortingEventHandler A_1);
        void add_Error(DatabaseEventsDual_ErrorEventHandler A_1);
        void remove_Error(DatabaseEventsDual_ErrorEventHandler A_1);
        void add_SqlStructureConsistency(DatabaseEventsDual_SqlStructureConsistencyEventHandler A_1);
        void remove_SqlStructureConsistency(DatabaseEventsDual_SqlStructureConsistencyEventHandler A_1);
        void add_ShutdownEx(DatabaseEventsDual_ShutdownExEventHandler A_1);
        void remove_ShutdownEx(DatabaseEventsDual_ShutdownExEventHandler A_1);
        void add_Progress2(DatabaseEventsDual_Progress2EventHandler A_1);
        void remove_Progress2(DatabaseEventsDual_Progress2EventHandler A_1);
    }

    /// <summary>
    /// TableEventsDual_Event uses add_/remove_ methods, while TableEventsDisp_Event further down
    /// declares events. Code written against one therefore does not compile against the other.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(TableEventsDual), typeof(TableEventsDual_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface TableEventsDual_Event
    {
        void add_Changed(TableEventsDual_ChangedEventHandler A_1);
        void remove_Changed(TableEventsDual_ChangedEventHandler A_1);
        void add_BeforeWrite(TableEventsDual_BeforeWriteEventHandler A_1);
        void remove_BeforeWrite(TableEventsDual_BeforeWriteEventHandler A_1);
        void add_BeforeInsert(TableEventsDual_BeforeInsertEventHandler A_1);
        void remove_BeforeInsert(TableEventsDual_BeforeInsertEventHandler A_1);
        void add_SearchingText(TableEventsDual_SearchingTextEventHandler A_1);
        void remove_SearchingText(TableEventsDual_SearchingTextEventHandler A_1);
        void add_Reindexing(TableEventsDual_ReindexingEventHandler A_1);
        void remove_Reindexing(TableEventsDual_ReindexingEventHandler A_1);
        void add_ModifyingFields(TableEventsDual_ModifyingFieldsEventHandler A_1);
        void remove_ModifyingFields(TableEventsDual_ModifyingFieldsEventHandler A_1);
        void add_BeforeDelete(TableEventsDual_BeforeDeleteEventHandler A_1);
        void remove_BeforeDelete(TableEventsDual_BeforeDeleteEventHandler A_1);
        void add_LookupValueListChanged(TableEventsDual_LookupValueListChangedEventHandler A_1);
        void remove_LookupValueListChanged(TableEventsDual_LookupValueListChangedEventHandler A_1);
    }

    /// <summary>
    /// PersistVar has only the Changed event in both families.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(PersistVarEventsDisp), typeof(PersistVarEventsDisp_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface PersistVarEventsDisp_Event
    {
        void add_Changed(PersistVarEventsDisp_ChangedEventHandler A_1);
        void remove_Changed(PersistVarEventsDisp_ChangedEventHandler A_1);
    }

    [ComVisible(false), ComEventInterface(typeof(PersistVarEventsDual), typeof(PersistVarEventsDual_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface PersistVarEventsDual_Event
    {
        void add_Changed(PersistVarEventsDual_ChangedEventHandler A_1);
        void remove_Changed(PersistVarEventsDual_ChangedEventHandler A_1);
    }

    /// <summary>
    /// These are real C# events, so `table.Changed += handler` works on a Table. The runtime still
    /// routes the subscription through TableEventsDisp_EventProvider.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(TableEventsDisp), typeof(TableEventsDisp_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface TableEventsDisp_Event
    {
        event TableEventsDisp_ChangedEventHandler Changed;
        event TableEventsDisp_BeforeWriteEventHandler BeforeWrite;
        event TableEventsDisp_BeforeInsertEventHandler BeforeInsert;
        event TableEventsDisp_SearchingTextEventHandler SearchingText;
        event TableEventsDisp_ReindexingEventHandler Reindexing;
        event TableEventsDisp_ModifyingFieldsEventHandler ModifyingFields;
        event TableEventsDisp_BeforeDeleteEventHandler BeforeDelete;
        event TableEventsDisp_LookupValueListChangedEventHandler LookupValueListChanged;
    }

    /// <summary>
    /// Parser exposes MsgBox and ClientText as events in both families.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(ParserEventsDisp), typeof(ParserEventsDisp_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ParserEventsDisp_Event
    {
        event ParserEventsDisp_MsgBoxEventHandler MsgBox;
        event ParserEventsDisp_ClientTextEventHandler ClientText;
    }

    [ComVisible(false), ComEventInterface(typeof(ParserEventsDual), typeof(ParserEventsDual_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ParserEventsDual_Event
    {
        event ParserEventsDual_MsgBoxEventHandler MsgBox;
        event ParserEventsDual_ClientTextEventHandler ClientText;
    }

    /// <summary>
    /// varDisplayValue arrives as whatever object the VARIANT held, so the handler must check its
    /// type itself.
    /// </summary>
    [ComVisible(false)]
    public delegate void ParserEventsDisp_MsgBoxEventHandler([In, MarshalAs(UnmanagedType.Struct)] object varDisplayValue);

    /// <summary>
    /// pbstrClientText is an out parameter, so C# requires every handler to assign it on every path
    /// before returning. Its value is sent back to the server as a BSTR.
    /// </summary>
    [ComVisible(false)]
    public delegate void ParserEventsDisp_ClientTextEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrId, [MarshalAs(UnmanagedType.BStr)] out string pbstrClientText);

    /// <summary>
    /// This is the same signature as the Disp MsgBox delegate, but it is a separate type that is
    /// not interchangeable with it.
    /// </summary>
    [ComVisible(false)]
    public delegate void ParserEventsDual_MsgBoxEventHandler([In, MarshalAs(UnmanagedType.Struct)] object varDisplayValue);

    /// <summary>
    /// As with the Disp ClientText delegate, every handler must assign pbstrClientText before it
    /// returns.
    /// </summary>
    [ComVisible(false)]
    public delegate void ParserEventsDual_ClientTextEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrId, [MarshalAs(UnmanagedType.BStr)] out string pbstrClientText);
}
