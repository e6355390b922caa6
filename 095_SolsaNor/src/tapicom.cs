/*
 * Declares how managed code sees four imported COM interfaces that report notifications about
 * calls, lines and providers, plus delegate types that copy their parameter lists. Each interface
 * has ComImport and a fixed Guid, so the runtime binds it to an existing COM interface instead of
 * defining a new one; the Guid and every DispId must keep matching that interface. __TAPI carries
 * most of the notifications. __TAPICalls, __TAPILines and __TAPIProviders each report an Added and
 * a Removed object of one kind. Each __TAPI_ delegate takes the same parameters, with the same
 * marshaling attributes, as the __TAPI member whose name it carries.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace SolsaNor
{
    /// <summary>
    /// Members are matched to the component by their DispId values, not by the order they are
    /// declared in, so renumbering a DispId or changing the Guid breaks the binding even if the C#
    /// still compiles.
    /// </summary>
    [TypeLibType(4240)]
    [Guid("2CDC2197-ECFC-43E9-B130-AB43D2E1E1E9")]
    [ComImport]
    [InterfaceType(2)]
    public interface __TAPI
    {
        /// <summary>
        /// PreserveSig keeps this managed signature as the native one, so no hidden HRESULT return
        /// is turned into an exception. InternalCall leaves the body to the runtime's COM binding.
        /// Every member of the four interfaces uses the same pair.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void CallAdded([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void CallRemoved([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(3)]
        void DebugLog([MarshalAs(UnmanagedType.BStr), In] string LogEvent);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(4)]
        void ErrorReturn([In] eTAPIErrors ErrorCode, [MarshalAs(UnmanagedType.BStr), In] string FunctionCall);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(5)]
        void LineAdded([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(6)]
        void LineClosed([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(7)]
        void LineOpened([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(8)]
        void LineRemoved([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(9)]
        void LineAddressState([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] int Address, [In] eTAPILineAddressState AddressState);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(10)]
        void LineAgentSpecific([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] int AgentExtensionIDIndex, [In] int HandlerSpecific1, [In] int HandlerSpecific2);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(11)]
        void LineAgentStatus([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] int AddressID, [In] int AgentStatus, [In] int AgentStatusDetail);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(12)]
        void LineAppNewCall([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] int AddressID, [MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineCallPrivilege Privilege);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(13)]
        void LineCallInfo([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineCallInfoState CallInfoState);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(14)]
        void LineCallState([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineCallStates CallState, [In] int CallStateDetail, [In] eTAPILineCallPrivilege CallPrivilege);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(15)]
        void FastSendCallState([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineCallStates CallState, [In] int CallStateDetail, [In] eTAPILineCallPrivilege CallPrivilege);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(16)]
        void LineGatherDigits([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] int GatherTermination);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(17)]
        void LineGenerate([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] int GenerateTermination);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(18)]
        void LineLineDevState([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] eTAPILineDevState DeviceState, [In] int DeviceStateDetail1, [In] int DeviceStateDetail2);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        void LineMonitorDigits([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] int Digit, [In] eTAPILineDigitMode DigitMode);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        void LineMonitorMedia([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineMediaMode MediaMode);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        void LineMonitorTone([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] int AppSpecific);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(22)]
        void LineDevSpecific([In] int hDevice, [In] int dwInstance, [In] int dwDevSpecific1, [In] int dwDevSpecific2, [In] int dwDevSpecific3);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        void RequestDropCall([MarshalAs(UnmanagedType.BStr), In] string Number, [In] int hwndRequestingApp, [In] int wRequestID);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(24)]
        void RequestMakeCall([MarshalAs(UnmanagedType.BStr), In] string Number);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(25)]
        void RequestMediaCall([MarshalAs(UnmanagedType.BStr), In] string Number);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(26)]
        void TAPICallBack([In] int hDevice, [In] eTAPILineStates dwMessage, [In] int dwInstance, [In] int dwParam1, [In] int dwParam2, [In] int dwParam3);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(27)]
        void TAPICallBackText([MarshalAs(UnmanagedType.BStr), In] string Information);
    }

    /// <summary>
    /// Added and Removed take their object by ref with both In and Out, so it is marshaled in both
    /// directions. If the receiver assigns obj, the caller sees the new reference after the call
    /// returns.
    /// </summary>
    [TypeLibType(4240)]
    [Guid("CA03F13B-8A30-4CC1-A155-13B6FB788A6C")]
    [InterfaceType(2)]
    [ComImport]
    public interface __TAPICalls
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void Added([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPICall obj);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void Removed([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPICall obj);
    }

    /// <summary>
    /// Follows the same Added/Removed by-ref pattern as __TAPICalls, but for TAPILine objects.
    /// </summary>
    [TypeLibType(4240)]
    [InterfaceType(2)]
    [Guid("4631FF15-17F5-4452-9451-720359289CA8")]
    [ComImport]
    public interface __TAPILines
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void Added([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPILine obj);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void Removed([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPILine obj);
    }

    /// <summary>
    /// Follows the same pattern again, for TAPIProvider objects, with DispIds 1 and 2 as in the
    /// other two collection interfaces.
    /// </summary>
    [TypeLibType(4240)]
    [Guid("5D3AEE78-007D-45CB-80C8-149F9C278243")]
    [ComImport]
    [InterfaceType(2)]
    public interface __TAPIProviders
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(1)]
        void Added([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPIProvider obj);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(2)]
        void Removed([MarshalAs(UnmanagedType.Interface), In, Out] ref TAPIProvider obj);
    }

    /// <summary>
    /// ComVisible(false) keeps each delegate in this file out of what COM sees. This one takes no
    /// arguments and, unlike the __TAPI_ delegates, copies no member of the interfaces declared
    /// here.
    /// </summary>
    [ComVisible(false)]
    public delegate void __APITimer_TimeOutEventHandler();

    /// <summary>
    /// Its parameters, including the MarshalAs attribute, match __TAPI.CallAdded, so a method that
    /// fits one fits the other.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPI_CallAddedEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall);

    [ComVisible(false)]
    public delegate void __TAPI_CallRemovedEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall);

    /// <summary>
    /// Has the same signature as __TAPI_LineCallStateEventHandler, but C# does not convert between
    /// distinct delegate types. A handler must be wrapped in the matching type for each
    /// notification.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPI_FastSendCallStateEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineCallStates CallState, [In] int CallStateDetail, [In] eTAPILineCallPrivilege CallPrivilege);

    [ComVisible(false)]
    public delegate void __TAPI_LineAddedEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine);

    [ComVisible(false)]
    public delegate void __TAPI_LineAddressStateEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] int Address, [In] eTAPILineAddressState AddressState);

    [ComVisible(false)]
    public delegate void __TAPI_LineAgentSpecificEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] int AgentExtensionIDIndex, [In] int HandlerSpecific1, [In] int HandlerSpecific2);

    [ComVisible(false)]
    public delegate void __TAPI_LineAgentStatusEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] int AddressID, [In] int AgentStatus, [In] int AgentStatusDetail);

    /// <summary>
    /// Copies LineAppNewCall. Both object parameters are marked as interface pointers, as in the
    /// interface.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPI_LineAppNewCallEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] int AddressID, [MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineCallPrivilege Privilege);

    [ComVisible(false)]
    public delegate void __TAPI_LineCallInfoEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineCallInfoState CallInfoState);

    [ComVisible(false)]
    public delegate void __TAPI_LineCallStateEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineCallStates CallState, [In] int CallStateDetail, [In] eTAPILineCallPrivilege CallPrivilege);

    [ComVisible(false)]
    public delegate void __TAPI_LineClosedEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine);

    /// <summary>
    /// Copies the five plain integers of LineDevSpecific, in the same order.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPI_LineDevSpecificEventHandler([In] int hDevice, [In] int dwInstance, [In] int dwDevSpecific1, [In] int dwDevSpecific2, [In] int dwDevSpecific3);

    [ComVisible(false)]
    public delegate void __TAPI_LineGatherDigitsEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] int GatherTermination);

    [ComVisible(false)]
    public delegate void __TAPI_LineGenerateEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] int GenerateTermination);

    [ComVisible(false)]
    public delegate void __TAPI_LineLineDevStateEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine, [In] eTAPILineDevState DeviceState, [In] int DeviceStateDetail1, [In] int DeviceStateDetail2);

    [ComVisible(false)]
    public delegate void __TAPI_LineMonitorDigitsEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] int Digit, [In] eTAPILineDigitMode DigitMode);

    [ComVisible(false)]
    public delegate void __TAPI_LineMonitorMediaEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] eTAPILineMediaMode MediaMode);

    [ComVisible(false)]
    public delegate void __TAPI_LineMonitorToneEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPICall objTAPICall, [In] int AppSpecific);

    [ComVisible(false)]
    public delegate void __TAPI_LineOpenedEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine);

    [ComVisible(false)]
    public delegate void __TAPI_LineRemovedEventHandler([MarshalAs(UnmanagedType.Interface), In] TAPILine objTAPILine);

    /// <summary>
    /// Copies TAPICallBack, keeping dwMessage typed as eTAPILineStates and the other five arguments
    /// as ints.
    /// </summary>
    [ComVisible(false)]
    public delegate void __TAPI_TAPICallBackEventHandler([In] int hDevice, [In] eTAPILineStates dwMessage, [In] int dwInstance, [In] int dwParam1, [In] int dwParam2, [In] int dwParam3);
}
