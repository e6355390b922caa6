// Members of the SolsaNor coclasses that SolsaNor.Core.cs adds to their interfaces, bound by the
// runtime to the COM object like the other extern members of these classes.
namespace SolsaNor
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    public partial class TAPIClass
    {
        /// <summary>
        /// Each event has the same name and delegate type as a member of __TAPI_Event in
        /// SolsaNor.Core.cs. That interface's ComEventInterface attribute names
        /// __TAPI_EventProvider, so the runtime routes adding or removing a handler on the COM
        /// object through that provider, not through code in this class. Keep both lists in step
        /// when an event is added or retyped.
        /// </summary>
        public virtual extern event __TAPI_CallAddedEventHandler CallAdded;
        public virtual extern event __TAPI_CallRemovedEventHandler CallRemoved;
        public virtual extern event __TAPI_DebugLogEventHandler DebugLog;
        public virtual extern event __TAPI_ErrorReturnEventHandler ErrorReturn;
        public virtual extern event __TAPI_LineAddedEventHandler LineAdded;
        public virtual extern event __TAPI_LineClosedEventHandler LineClosed;
        public virtual extern event __TAPI_LineOpenedEventHandler LineOpened;
        public virtual extern event __TAPI_LineRemovedEventHandler LineRemoved;
        public virtual extern event __TAPI_LineAddressStateEventHandler LineAddressState;
        public virtual extern event __TAPI_LineAgentSpecificEventHandler LineAgentSpecific;
        public virtual extern event __TAPI_LineAgentStatusEventHandler LineAgentStatus;
        public virtual extern event __TAPI_LineAppNewCallEventHandler LineAppNewCall;
        public virtual extern event __TAPI_LineCallInfoEventHandler LineCallInfo;
        public virtual extern event __TAPI_LineCallStateEventHandler LineCallState;
        public virtual extern event __TAPI_FastSendCallStateEventHandler FastSendCallState;
        public virtual extern event __TAPI_LineGatherDigitsEventHandler LineGatherDigits;
        public virtual extern event __TAPI_LineGenerateEventHandler LineGenerate;
        public virtual extern event __TAPI_LineLineDevStateEventHandler LineLineDevState;
        public virtual extern event __TAPI_LineMonitorDigitsEventHandler LineMonitorDigits;
        public virtual extern event __TAPI_LineMonitorMediaEventHandler LineMonitorMedia;
        public virtual extern event __TAPI_LineMonitorToneEventHandler LineMonitorTone;
        public virtual extern event __TAPI_LineDevSpecificEventHandler LineDevSpecific;
        /// <summary>
        /// The three request events carry only strings and ints. The drop request also passes the
        /// requesting window handle and a request id, both as int, as its delegate in
        /// SolsaNor.Core.cs declares.
        /// </summary>
        public virtual extern event __TAPI_RequestDropCallEventHandler RequestDropCall;
        public virtual extern event __TAPI_RequestMakeCallEventHandler RequestMakeCall;
        public virtual extern event __TAPI_RequestMediaCallEventHandler RequestMediaCall;
        public virtual extern event __TAPI_TAPICallBackEventHandler TAPICallBack;
        public virtual extern event __TAPI_TAPICallBackTextEventHandler TAPICallBackText;
        /// <summary>
        /// InternalCall with MethodCodeType.Runtime leaves the body to the runtime, which forwards
        /// the call to the COM object. MarshalAs Interface wraps the returned interface pointer as
        /// TAPILines. Because TAPILines also derives from __TAPILines_Event, a caller can hook
        /// Added and Removed on the returned collection directly.
        /// </summary>
        public virtual extern TAPILines Lines { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    public partial class TAPICallClass
    {
        /// <summary>
        /// Each BStr getter turns the COM BSTR result into a managed string. The attributes here
        /// repeat those on _TAPICall in SolsaNor.Core.cs, so the class and interface members stay
        /// the same signature.
        /// </summary>
        public virtual extern string Key { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern TAPILine Line { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The call state comes back as the enum eTAPILineCallStates with no MarshalAs, so it
        /// travels as its underlying integer value.
        /// </summary>
        public virtual extern eTAPILineCallStates CallState { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        public virtual extern string CallerID { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern string CalledID { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern bool IsOutGoingCall { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// hCall and the three ids after it are plain ints read from the COM object, and no
        /// conversion or range check is applied here.
        /// </summary>
        public virtual extern int hCall { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        public virtual extern int AddressID { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        public virtual extern int CallID { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        public virtual extern int CompletionID { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// The name, display and user-user strings are all BSTR results like CallerID, and any of
        /// them may come back empty depending on what the COM object holds for the call.
        /// </summary>
        public virtual extern string CalledIDName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern string CallerIDName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern string ConnectedIDName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern string Display { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern string UserUserInfo { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    public partial class TAPILineClass
    {
        /// <summary>
        /// Key and LineName are BSTR results like the call strings above. hLine is an int handle
        /// passed through unchanged.
        /// </summary>
        public virtual extern string Key { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern string LineName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        public virtual extern int hLine { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Calls returns TAPICalls, which also derives from __TAPICalls_Event, so handlers for a
        /// line's Added and Removed calls can be attached on the returned object.
        /// </summary>
        public virtual extern TAPICalls Calls { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Provider is wrapped as the TAPIProvider interface declared in SolsaNor.Core.cs.
        /// </summary>
        public virtual extern TAPIProvider Provider { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The four MaxNum limits are ints read straight from the COM object, with no check on
        /// their range here.
        /// </summary>
        public virtual extern int MaxNumActiveCalls { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        public virtual extern int MaxNumOnHoldCalls { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        public virtual extern int MaxNumConference { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        public virtual extern int MaxNumTransConf { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }

    public partial class TAPILinesClass
    {
        /// <summary>
        /// The handler types pass the added or removed TAPILine by ref, as declared in
        /// SolsaNor.Core.cs. Subscribing goes through __TAPILines_EventProvider, named on
        /// __TAPILines_Event.
        /// </summary>
        public virtual extern event __TAPILines_AddedEventHandler Added;
        public virtual extern event __TAPILines_RemovedEventHandler Removed;
    }

    public partial class TAPICallsClass
    {
        /// <summary>
        /// These match __TAPICalls_Event, and each handler receives the affected TAPICall by ref.
        /// </summary>
        public virtual extern event __TAPICalls_AddedEventHandler Added;
        public virtual extern event __TAPICalls_RemovedEventHandler Removed;
    }
}
