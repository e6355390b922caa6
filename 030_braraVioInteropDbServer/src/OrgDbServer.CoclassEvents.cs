// Event accessors of the coclasses DatabaseClass and PersistVarClass, bound by the runtime to the
// server's connection points like the other extern members of those classes.
namespace braraVio.Interop.DbServer
{
    using System.Runtime.CompilerServices;

    public partial class DatabaseClass
    {
        /// <summary>
        /// Each connection-point accessor here is a plain method, not an event declaration, so C#
        /// `+=` does not bind to it. Callers invoke add_Shutdown(handler) to subscribe and
        /// remove_Shutdown(handler) to unsubscribe. The parameter A_1 is the delegate that receives
        /// the server's calls. Pass remove_ a delegate equal to the one given to add_; a different
        /// delegate leaves the first one subscribed and still called. Every event in this class has
        /// two overloads of each accessor, one taking a Disp delegate type and one a Dual delegate
        /// type, and the compiler picks between them by A_1's type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Shutdown(DatabaseEventsDisp_ShutdownEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Shutdown(DatabaseEventsDisp_ShutdownEventHandler A_1);
        /// <summary>
        /// With the Disp and Dual overloads side by side, a lambda or method group given to
        /// add_DocumentCreated is ambiguous. Name the delegate type, as in new
        /// DatabaseEventsDisp_DocumentCreatedEventHandler(OnCreated), so the intended overload is
        /// chosen.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_DocumentCreated(DatabaseEventsDisp_DocumentCreatedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_DocumentCreated(DatabaseEventsDisp_DocumentCreatedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_DocumentOpen(DatabaseEventsDisp_DocumentOpenEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_DocumentOpen(DatabaseEventsDisp_DocumentOpenEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_DocumentClosed(DatabaseEventsDisp_DocumentClosedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_DocumentClosed(DatabaseEventsDisp_DocumentClosedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_DocumentVerb(DatabaseEventsDisp_DocumentVerbEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_DocumentVerb(DatabaseEventsDisp_DocumentVerbEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Progress(DatabaseEventsDisp_ProgressEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Progress(DatabaseEventsDisp_ProgressEventHandler A_1);
        /// <summary>
        /// ShutdownWarning sits beside Shutdown and ShutdownEx as a separate subscription. A
        /// handler added to one of them receives nothing from the others, so a caller that must see
        /// every shutdown-related call adds a handler to each one it needs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_ShutdownWarning(DatabaseEventsDisp_ShutdownWarningEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_ShutdownWarning(DatabaseEventsDisp_ShutdownWarningEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Aborting(DatabaseEventsDisp_AbortingEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Aborting(DatabaseEventsDisp_AbortingEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Error(DatabaseEventsDisp_ErrorEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Error(DatabaseEventsDisp_ErrorEventHandler A_1);
        /// <summary>
        /// The Disp accessor pairs from Shutdown through Progress2 follow one fixed event order.
        /// The Dual accessor pairs below repeat that order, so a new event needs both an add_ and a
        /// remove_ in each of the two groups.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_SqlStructureConsistency(DatabaseEventsDisp_SqlStructureConsistencyEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_SqlStructureConsistency(DatabaseEventsDisp_SqlStructureConsistencyEventHandler A_1);
        /// <summary>
        /// ShutdownEx and Progress2 are separate events from Shutdown and Progress, each with its
        /// own delegate types. Subscribing to Progress therefore does not deliver Progress2 calls,
        /// and the reverse also holds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_ShutdownEx(DatabaseEventsDisp_ShutdownExEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_ShutdownEx(DatabaseEventsDisp_ShutdownExEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Progress2(DatabaseEventsDisp_Progress2EventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Progress2(DatabaseEventsDisp_Progress2EventHandler A_1);
        /// <summary>
        /// From here the same twelve event names repeat with DatabaseEventsDual_ delegate types.
        /// They share names with the Disp accessors above and differ only in parameter type, so
        /// each pair is a separate overload and is subscribed and removed independently. A handler
        /// added through the Dual add_Shutdown is removed only by the Dual remove_Shutdown.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Shutdown(DatabaseEventsDual_ShutdownEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Shutdown(DatabaseEventsDual_ShutdownEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_DocumentCreated(DatabaseEventsDual_DocumentCreatedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_DocumentCreated(DatabaseEventsDual_DocumentCreatedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_DocumentOpen(DatabaseEventsDual_DocumentOpenEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_DocumentOpen(DatabaseEventsDual_DocumentOpenEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_DocumentClosed(DatabaseEventsDual_DocumentClosedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_DocumentClosed(DatabaseEventsDual_DocumentClosedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_DocumentVerb(DatabaseEventsDual_DocumentVerbEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_DocumentVerb(DatabaseEventsDual_DocumentVerbEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Progress(DatabaseEventsDual_ProgressEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Progress(DatabaseEventsDual_ProgressEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_ShutdownWarning(DatabaseEventsDual_ShutdownWarningEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_ShutdownWarning(DatabaseEventsDual_ShutdownWarningEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Aborting(DatabaseEventsDual_AbortingEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Aborting(DatabaseEventsDual_AbortingEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Error(DatabaseEventsDual_ErrorEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Error(DatabaseEventsDual_ErrorEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_SqlStructureConsistency(DatabaseEventsDual_SqlStructureConsistencyEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_SqlStructureConsistency(DatabaseEventsDual_SqlStructureConsistencyEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_ShutdownEx(DatabaseEventsDual_ShutdownExEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_ShutdownEx(DatabaseEventsDual_ShutdownExEventHandler A_1);
        /// <summary>
        /// Progress2 closes the Dual group. Its pair mirrors the Disp
        /// add_Progress2/remove_Progress2 above, so a subscription made through one overload must
        /// be removed through the matching overload of the same delegate type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Progress2(DatabaseEventsDual_Progress2EventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Progress2(DatabaseEventsDual_Progress2EventHandler A_1);
    }

    public partial class PersistVarClass
    {
        /// <summary>
        /// PersistVarClass has a single event, Changed, with the same Disp/Dual split as
        /// DatabaseClass. Keep the delegate instance passed to add_Changed so the same instance can
        /// be handed to remove_Changed when the subscription should end.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Changed(PersistVarEventsDisp_ChangedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Changed(PersistVarEventsDisp_ChangedEventHandler A_1);
        /// <summary>
        /// The Dual overload of Changed is independent of the Disp one. A caller that has added
        /// handlers through both overloads must remove each with its own remove_Changed overload.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void add_Changed(PersistVarEventsDual_ChangedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] public virtual extern void remove_Changed(PersistVarEventsDual_ChangedEventHandler A_1);
    }
}
