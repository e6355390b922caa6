// Declarations of the SolsaNor type library that the other files of this part refer to and that
// 101 braraVio.Phone uses: the coclass interfaces, the .NET event interfaces of the source
// interfaces with their delegates, and the line, call and session members that the callers read.
// The members added here carry no DispIds of the real library.
namespace SolsaNor
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid is the interface id the runtime asks the COM object for. CoClass lets C# code write
    /// new TAPI(), which creates TAPIClass and returns it typed as this interface. Deriving from
    /// __TAPI_Event gives that reference the event members as well as the _TAPI members.
    /// </summary>
    [ComImport, Guid("F3768F26-D2B7-4D98-801A-5E0EA1D0B0A2"), CoClass(typeof(TAPIClass))]
    public interface TAPI : _TAPI, __TAPI_Event
    {
    }

    /// <summary>
    /// TAPICall and TAPILine add no events, only the members of _TAPICall and _TAPILine. The
    /// delegates of the collection events hand these types to their handlers.
    /// </summary>
    [ComImport, Guid("CF970285-6C2C-4296-A188-36D1AE4BD50D"), CoClass(typeof(TAPICallClass))]
    public interface TAPICall : _TAPICall
    {
    }

    [ComImport, Guid("73446999-62EA-4BFB-AFB1-12397CAFD235"), CoClass(typeof(TAPILineClass))]
    public interface TAPILine : _TAPILine
    {
    }

    /// <summary>
    /// TAPILines and TAPICalls each join a member interface with the event interface of their
    /// source, so one reference serves both for reading and for hooking Added and Removed.
    /// </summary>
    [ComImport, Guid("EB4F9B75-8A42-49BD-BD66-8CE40E229553"), CoClass(typeof(TAPILinesClass))]
    public interface TAPILines : _TAPILines, __TAPILines_Event
    {
    }

    [ComImport, Guid("393BC6C3-93DA-4DED-999E-1433DC60D1A1"), CoClass(typeof(TAPICallsClass))]
    public interface TAPICalls : _TAPICalls, __TAPICalls_Event
    {
    }

    /// <summary>
    /// The remaining interfaces, down to TAPILineForwardList, only pair a member interface with its
    /// coclass. APITimer also takes __APITimer_Event for TimeOut.
    /// </summary>
    [ComImport, Guid("F1D12A7A-300D-40DE-9E23-056F1F51D5BD"), CoClass(typeof(TAPITextClass))]
    public interface TAPIText : _TAPIText
    {
    }

    [ComImport, Guid("F2404287-715F-4818-9094-7EE033BC8A5F"), CoClass(typeof(TAPIProviderClass))]
    public interface TAPIProvider : _TAPIProvider
    {
    }

    [ComImport, Guid("BE752BE1-D487-4E7C-9746-7182A2AB9CC6"), CoClass(typeof(TAPIApplicationsClass))]
    public interface TAPIApplications : _TAPIApplications
    {
    }

    [ComImport, Guid("8E21A635-8A3F-48C3-92D6-F8C13F4C7B8D"), CoClass(typeof(TAPILineForwardListClass))]
    public interface TAPILineForwardList : _TAPILineForwardList
    {
    }

    [ComImport, Guid("0497E9D4-FA90-4E5A-A716-561549BEA9AF"), CoClass(typeof(APITimerClass))]
    public interface APITimer : _APITimer, __APITimer_Event
    {
    }

    public partial interface _TAPI
    {
        /// <summary>
        /// The getter's MarshalAs Interface matches TAPIClass.Lines in SolsaNor.Coclasses.cs.
        /// </summary>
        TAPILines Lines { [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    public partial interface _TAPICall
    {
        /// <summary>
        /// Every member below has an extern counterpart with the same type and marshaling on
        /// TAPICallClass. A change here needs the same change there.
        /// </summary>
        string Key { [return: MarshalAs(UnmanagedType.BStr)] get; }
        TAPILine Line { [return: MarshalAs(UnmanagedType.Interface)] get; }
        eTAPILineCallStates CallState { get; }
        string CallerID { [return: MarshalAs(UnmanagedType.BStr)] get; }
        string CalledID { [return: MarshalAs(UnmanagedType.BStr)] get; }
        bool IsOutGoingCall { get; }
        int hCall { get; }
        int AddressID { get; }
        int CallID { get; }
        int CompletionID { get; }
        string CalledIDName { [return: MarshalAs(UnmanagedType.BStr)] get; }
        string CallerIDName { [return: MarshalAs(UnmanagedType.BStr)] get; }
        string ConnectedIDName { [return: MarshalAs(UnmanagedType.BStr)] get; }
        string Display { [return: MarshalAs(UnmanagedType.BStr)] get; }
        string UserUserInfo { [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    public partial interface _TAPILine
    {
        /// <summary>
        /// Members mirrored on TAPILineClass in SolsaNor.Coclasses.cs with identical return
        /// marshaling.
        /// </summary>
        string Key { [return: MarshalAs(UnmanagedType.BStr)] get; }
        string LineName { [return: MarshalAs(UnmanagedType.BStr)] get; }
        int hLine { get; }
        TAPICalls Calls { [return: MarshalAs(UnmanagedType.Interface)] get; }
        TAPIProvider Provider { [return: MarshalAs(UnmanagedType.Interface)] get; }
        int MaxNumActiveCalls { get; }
        int MaxNumOnHoldCalls { get; }
        int MaxNumConference { get; }
        int MaxNumTransConf { get; }
    }

    /// <summary>
    /// ComEventInterface tells the runtime that __TAPI is the source interface behind these events.
    /// It also says __TAPI_EventProvider is the class it builds to service add and remove.
    /// ComVisible(false) keeps the interface out of COM exports, and FHidden marks it hidden in the
    /// type library.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(__TAPI), typeof(__TAPI_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __TAPI_Event
    {
        event __TAPI_CallAddedEventHandler CallAdded;
        event __TAPI_CallRemovedEventHandler CallRemoved;
        event __TAPI_DebugLogEventHandler DebugLog;
        event __TAPI_ErrorReturnEventHandler ErrorReturn;
        event __TAPI_LineAddedEventHandler LineAdded;
        event __TAPI_LineClosedEventHandler LineClosed;
        event __TAPI_LineOpenedEventHandler LineOpened;
        event __TAPI_LineRemovedEventHandler LineRemoved;
        event __TAPI_LineAddressStateEventHandler LineAddressState;
        event __TAPI_LineAgentSpecificEventHandler LineAgentSpecific;
        event __TAPI_LineAgentStatusEventHandler LineAgentStatus;
        event __TAPI_LineAppNewCallEventHandler LineAppNewCall;
        event __TAPI_LineCallInfoEventHandler LineCallInfo;
        event __TAPI_LineCallStateEventHandler LineCallState;
        event __TAPI_FastSendCallStateEventHandler FastSendCallState;
        event __TAPI_LineGatherDigitsEventHandler LineGatherDigits;
        event __TAPI_LineGenerateEventHandler LineGenerate;
        event __TAPI_LineLineDevStateEventHandler LineLineDevState;
        event __TAPI_LineMonitorDigitsEventHandler LineMonitorDigits;
        event __TAPI_LineMonitorMediaEventHandler LineMonitorMedia;
        event __TAPI_LineMonitorToneEventHandler LineMonitorTone;
        event __TAPI_LineDevSpecificEventHandler LineDevSpecific;
        event __TAPI_RequestDropCallEventHandler RequestDropCall;
        event __TAPI_RequestMakeCallEventHandler RequestMakeCall;
        event __TAPI_RequestMediaCallEventHandler RequestMediaCall;
        event __TAPI_TAPICallBackEventHandler TAPICallBack;
        event __TAPI_TAPICallBackTextEventHandler TAPICallBackText;
    }

    /// <summary>
    /// The same pattern as __TAPI_Event, with __TAPILines as the source and
    /// __TAPILines_EventProvider as the provider. __TAPICalls_Event and __TAPIProviders_Event below
    /// follow it for their own sources.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(__TAPILines), typeof(__TAPILines_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __TAPILines_Event
    {
        event __TAPILines_AddedEventHandler Added;
        event __TAPILines_RemovedEventHandler Removed;
    }

    [ComVisible(false), ComEventInterface(typeof(__TAPICalls), typeof(__TAPICalls_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __TAPICalls_Event
    {
        event __TAPICalls_AddedEventHandler Added;
        event __TAPICalls_RemovedEventHandler Removed;
    }

    [ComVisible(false), ComEventInterface(typeof(__TAPIProviders), typeof(__TAPIProviders_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __TAPIProviders_Event
    {
        event __TAPIProviders_AddedEventHandler Added;
        event __TAPIProviders_RemovedEventHandler Removed;
    }

    /// <summary>
    /// TimeOut is the only timer event. Its provider is __APITimer_EventProvider, whose
    /// ReleaseEventSinks appears further down.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(__APITimer), typeof(__APITimer_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface __APITimer_Event
    {
        event __APITimer_TimeOutEventHandler TimeOut;
    }

    /// <summary>
    /// BStr with In marshals the log text one way, from the event source into the handler.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPI_DebugLogEventHandler([MarshalAs(UnmanagedType.BStr), In] string LogEvent);

    /// <summary>
    /// The handler gets the error as eTAPIErrors, passed as its underlying integer, plus the name
    /// of the call that returned it.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPI_ErrorReturnEventHandler([In] eTAPIErrors ErrorCode, [MarshalAs(UnmanagedType.BStr), In] string FunctionCall);

    /// <summary>
    /// The window handle and request id arrive as 32-bit ints.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPI_RequestDropCallEventHandler([MarshalAs(UnmanagedType.BStr), In] string Number, [In] int hwndRequestingApp, [In] int wRequestID);

    [ComVisible(false)]
    public delegate void __TAPI_RequestMakeCallEventHandler([MarshalAs(UnmanagedType.BStr), In] string Number);

    [ComVisible(false)]
    public delegate void __TAPI_RequestMediaCallEventHandler([MarshalAs(UnmanagedType.BStr), In] string Number);

    [ComVisible(false)]
    public delegate void __TAPI_TAPICallBackTextEventHandler([MarshalAs(UnmanagedType.BStr), In] string Information);

    /// <summary>
    /// In, Out with ref marshals the object both ways, so a handler that assigns obj hands the new
    /// reference back to the event source. The line and provider delegates below use the same form.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPICalls_AddedEventHandler([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPICall obj);

    [ComVisible(false)]
    public delegate void __TAPICalls_RemovedEventHandler([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPICall obj);

    [ComVisible(false)]
    public delegate void __TAPILines_AddedEventHandler([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPILine obj);

    [ComVisible(false)]
    public delegate void __TAPILines_RemovedEventHandler([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPILine obj);

    [ComVisible(false)]
    public delegate void __TAPIProviders_AddedEventHandler([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPIProvider obj);

    [ComVisible(false)]
    public delegate void __TAPIProviders_RemovedEventHandler([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPIProvider obj);

    // The timer's event, bound by the runtime to the COM object like its other members (the timer
    // stays a COM class in the SolsaNor stand-in as well).
    public partial class APITimerClass
    {
        /// <summary>
        /// TimeOut keeps the name and delegate of __APITimer_Event.TimeOut.
        /// </summary>
        public virtual extern event __APITimer_TimeOutEventHandler TimeOut;
    }

    // The event providers subscribe through their add_/remove_ methods; the events of the
    // interfaces hand on to them.
    internal sealed partial class __TAPI_EventProvider
    {
        /// <summary>
        /// Explicit implementation makes these events reachable only through __TAPI_Event. That is
        /// the interface the runtime uses once it has created the provider. Each accessor passes
        /// the handler unchanged to the matching add_ or remove_ method.
        /// </summary>
        event __TAPI_CallAddedEventHandler __TAPI_Event.CallAdded { add => add_CallAdded(value); remove => remove_CallAdded(value); }
        event __TAPI_CallRemovedEventHandler __TAPI_Event.CallRemoved { add => add_CallRemoved(value); remove => remove_CallRemoved(value); }
        event __TAPI_DebugLogEventHandler __TAPI_Event.DebugLog { add => add_DebugLog(value); remove => remove_DebugLog(value); }
        event __TAPI_ErrorReturnEventHandler __TAPI_Event.ErrorReturn { add => add_ErrorReturn(value); remove => remove_ErrorReturn(value); }
        event __TAPI_LineAddedEventHandler __TAPI_Event.LineAdded { add => add_LineAdded(value); remove => remove_LineAdded(value); }
        event __TAPI_LineClosedEventHandler __TAPI_Event.LineClosed { add => add_LineClosed(value); remove => remove_LineClosed(value); }
        event __TAPI_LineOpenedEventHandler __TAPI_Event.LineOpened { add => add_LineOpened(value); remove => remove_LineOpened(value); }
        event __TAPI_LineRemovedEventHandler __TAPI_Event.LineRemoved { add => add_LineRemoved(value); remove => remove_LineRemoved(value); }
        event __TAPI_LineAddressStateEventHandler __TAPI_Event.LineAddressState { add => add_LineAddressState(value); remove => remove_LineAddressState(value); }
        event __TAPI_LineAgentSpecificEventHandler __TAPI_Event.LineAgentSpecific { add => add_LineAgentSpecific(value); remove => remove_LineAgentSpecific(value); }
        event __TAPI_LineAgentStatusEventHandler __TAPI_Event.LineAgentStatus { add => add_LineAgentStatus(value); remove => remove_LineAgentStatus(value); }
        event __TAPI_LineAppNewCallEventHandler __TAPI_Event.LineAppNewCall { add => add_LineAppNewCall(value); remove => remove_LineAppNewCall(value); }
        event __TAPI_LineCallInfoEventHandler __TAPI_Event.LineCallInfo { add => add_LineCallInfo(value); remove => remove_LineCallInfo(value); }
        event __TAPI_LineCallStateEventHandler __TAPI_Event.LineCallState { add => add_LineCallState(value); remove => remove_LineCallState(value); }
        event __TAPI_FastSendCallStateEventHandler __TAPI_Event.FastSendCallState { add => add_FastSendCallState(value); remove => remove_FastSendCallState(value); }
        event __TAPI_LineGatherDigitsEventHandler __TAPI_Event.LineGatherDigits { add => add_LineGatherDigits(value); remove => remove_LineGatherDigits(value); }
        event __TAPI_LineGenerateEventHandler __TAPI_Event.LineGenerate { add => add_LineGenerate(value); remove => remove_LineGenerate(value); }
        event __TAPI_LineLineDevStateEventHandler __TAPI_Event.LineLineDevState { add => add_LineLineDevState(value); remove => remove_LineLineDevState(value); }
        event __TAPI_LineMonitorDigitsEventHandler __TAPI_Event.LineMonitorDigits { add => add_LineMonitorDigits(value); remove => remove_LineMonitorDigits(value); }
        event __TAPI_LineMonitorMediaEventHandler __TAPI_Event.LineMonitorMedia { add => add_LineMonitorMedia(value); remove => remove_LineMonitorMedia(value); }
        event __TAPI_LineMonitorToneEventHandler __TAPI_Event.LineMonitorTone { add => add_LineMonitorTone(value); remove => remove_LineMonitorTone(value); }
        event __TAPI_LineDevSpecificEventHandler __TAPI_Event.LineDevSpecific { add => add_LineDevSpecific(value); remove => remove_LineDevSpecific(value); }
        event __TAPI_RequestDropCallEventHandler __TAPI_Event.RequestDropCall { add => add_RequestDropCall(value); remove => remove_RequestDropCall(value); }
        event __TAPI_RequestMakeCallEventHandler __TAPI_Event.RequestMakeCall { add => add_RequestMakeCall(value); remove => remove_RequestMakeCall(value); }
        event __TAPI_RequestMediaCallEventHandler __TAPI_Event.RequestMediaCall { add => add_RequestMediaCall(value); remove => remove_RequestMediaCall(value); }
        event __TAPI_TAPICallBackEventHandler __TAPI_Event.TAPICallBack { add => add_TAPICallBack(value); remove => remove_TAPICallBack(value); }
        event __TAPI_TAPICallBackTextEventHandler __TAPI_Event.TAPICallBackText { add => add_TAPICallBackText(value); remove => remove_TAPICallBackText(value); }
    }

    internal sealed partial class __TAPILines_EventProvider
    {
        /// <summary>
        /// The lambda recovers each sink's cookie by casting it to __TAPILines_SinkHelper. The
        /// connection point and sink list go by ref so Release can clear the provider's own fields.
        /// </summary>
        private void ReleaseEventSinks() => EventSinks.Release(this, ref m_ConnectionPoint, ref m_aEventSinkHelpers, sink => ((__TAPILines_SinkHelper)sink).m_dwCookie);
        event __TAPILines_AddedEventHandler __TAPILines_Event.Added { add => add_Added(value); remove => remove_Added(value); }
        event __TAPILines_RemovedEventHandler __TAPILines_Event.Removed { add => add_Removed(value); remove => remove_Removed(value); }
    }

    internal sealed partial class __TAPICalls_EventProvider
    {
        /// <summary>
        /// Same as the lines provider, but each sink is read as __TAPICalls_SinkHelper.
        /// </summary>
        private void ReleaseEventSinks() => EventSinks.Release(this, ref m_ConnectionPoint, ref m_aEventSinkHelpers, sink => ((__TAPICalls_SinkHelper)sink).m_dwCookie);
        event __TAPICalls_AddedEventHandler __TAPICalls_Event.Added { add => add_Added(value); remove => remove_Added(value); }
        event __TAPICalls_RemovedEventHandler __TAPICalls_Event.Removed { add => add_Removed(value); remove => remove_Removed(value); }
    }

    internal sealed partial class __TAPIProviders_EventProvider
    {
        /// <summary>
        /// Same pattern, with sinks read as __TAPIProviders_SinkHelper.
        /// </summary>
        private void ReleaseEventSinks() => EventSinks.Release(this, ref m_ConnectionPoint, ref m_aEventSinkHelpers, sink => ((__TAPIProviders_SinkHelper)sink).m_dwCookie);
        event __TAPIProviders_AddedEventHandler __TAPIProviders_Event.Added { add => add_Added(value); remove => remove_Added(value); }
        event __TAPIProviders_RemovedEventHandler __TAPIProviders_Event.Removed { add => add_Removed(value); remove => remove_Removed(value); }
    }

    internal sealed partial class __APITimer_EventProvider
    {
        /// <summary>
        /// Same pattern for the timer, with sinks read as __APITimer_SinkHelper.
        /// </summary>
        private void ReleaseEventSinks() => EventSinks.Release(this, ref m_ConnectionPoint, ref m_aEventSinkHelpers, sink => ((__APITimer_SinkHelper)sink).m_dwCookie);
        event __APITimer_TimeOutEventHandler __APITimer_Event.TimeOut { add => add_TimeOut(value); remove => remove_TimeOut(value); }
    }

    // What Dispose of the collection and timer event providers runs: every sink still advised is
    // unadvised and the connection point released, as when the last handler is removed.
    internal static class EventSinks
    {
        /// <summary>
        /// When connectionPoint is already null, nothing is done. That makes a second call, or a
        /// call on a provider that never subscribed, a no-op. Otherwise every sink is unadvised in
        /// list order before the connection point is released and both fields are nulled.
        /// </summary>
        internal static void Release(object provider, ref System.Runtime.InteropServices.ComTypes.IConnectionPoint connectionPoint, ref System.Collections.ArrayList sinks, Func<object, int> cookie)
        {
            // Locking the provider object serializes this release with any other code that takes
            // the same lock. The try/finally frees the lock even if Unadvise throws.
            System.Threading.Monitor.Enter(provider);
            try
            {
                // A null connection point means no sink was ever advised, or they were already
                // released.
                if (connectionPoint != null)
                {
                    // The cookie is the value that identifies the sink's subscription on the
                    // connection point. Unadvise needs it to disconnect that sink.
                    foreach (object sink in sinks)
                        connectionPoint.Unadvise(cookie(sink));
                    // ReleaseComObject drops the runtime wrapper's reference to the connection
                    // point. Later use of that wrapper would fail, so the field is nulled right
                    // after.
                    Marshal.ReleaseComObject(connectionPoint);
                    // Nulling both fields through ref clears them on the provider itself, so a
                    // later call takes the null branch above.
                    connectionPoint = null;
                    sinks = null;
                }
            }
            finally
            {
                // Exiting here pairs with the Enter above on every path, including an exception
                // from Unadvise or ReleaseComObject.
                System.Threading.Monitor.Exit(provider);
            }
        }
    }
}
