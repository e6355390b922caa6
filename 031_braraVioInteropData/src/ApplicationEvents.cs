/*
 * Declares two COM views of one set of application events, along with managed delegate types that
 * match each event. ApplicationEventsDisp receives its calls through IDispatch, matched by DispId.
 * ApplicationEventsDual receives the same events bound by vtable slot. Events with ref parameters
 * let the receiver write an answer back to the raising side, through the bool flags and the BSTR
 * strings. The delegates repeat those parameter lists for managed handlers and are kept out of
 * COM.
 */
namespace braraVio.Interop.Data
{
    using braraVio.Interop.DbServer;
    using stdole;
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Calls are matched by the DispId on each member, not by declaration order. Members here can
    /// be reordered, but each DispId must equal the one the event source sends. The Guid ties this
    /// view to its interface in the type library.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, Guid("F424780B-F846-40A7-A715-759FC6017BDF"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ApplicationEventsDisp
    {
        /// <summary>
        /// PreserveSig on a void method means a failing HRESULT from this call is not turned into
        /// an exception.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        void CommandAvailableEx([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbAvailable, [In, Out] ref bool pbDontCare);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void CommandAvailable([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbAvailable);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void Command([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbProceed);
        /// <summary>
        /// The string goes as a BSTR in both directions, so a handler can replace it, and the new
        /// text returns to the caller together with pbProceed.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void DocTemplateSelected([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocTemplate, [In, Out] ref bool pbProceed);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        void DocTypeSelected([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrClsId, [In, Out] ref bool pbProceed);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void DocSourceSelected([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocSource, [In, Out] ref bool pbProceed);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        void ActiveWorkspaceGroupChanged();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)]
        void ActiveWorkspaceChanged();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        void ActiveTableLayoutChanged();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        void MessageConfirmed([In] int lMessageId, [In] OrgDataShowMessageEnum Response);
        /// <summary>
        /// Timer has DispId 1 even though it is declared last, since only the DispId decides which
        /// member a call reaches.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void Timer();
    }

    /// <summary>
    /// These delegates are hidden from COM. Each one repeats the parameter list of the interface
    /// member whose name it ends with.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler();
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler();
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler();
    /// <summary>
    /// pbAvailable stays ref, so a handler sees the incoming value and may overwrite it.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_CommandAvailableEventHandler([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbAvailable);
    /// <summary>
    /// pbDontCare is out here while the interface takes it by ref. A handler must therefore assign
    /// it before returning and cannot read the value that came in.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_CommandAvailableExEventHandler([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbAvailable, out bool pbDontCare);
    /// <summary>
    /// Because pbProceed is out, C# requires every handler to assign it on every return path.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_CommandEventHandler([In] OrgDataCommandEnum CommandId, out bool pbProceed);
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_MessageConfirmedEventHandler([In] int lMessageId, [In] OrgDataShowMessageEnum Response);
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_TimerEventHandler();
    /// <summary>
    /// Bound through the IUnknown vtable, so slot order is the declaration order: Timer comes first
    /// and CommandAvailableEx last. Moving or inserting a member shifts every later slot. FHidden
    /// marks the interface as one not shown to users of the type library.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FOleAutomation), Guid("A980FBEF-D7AC-4C61-8574-7A39BB0891AD"), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface ApplicationEventsDual
    {
        /// <summary>
        /// Without PreserveSig, a failing HRESULT returned from any of these calls is raised as an
        /// exception.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Timer();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void CommandAvailable([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbAvailable);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Command([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbProceed);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void DocTemplateSelected([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocTemplate, [In, Out] ref bool pbProceed);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void DocTypeSelected([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrClsId, [In, Out] ref bool pbProceed);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void DocSourceSelected([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocSource, [In, Out] ref bool pbProceed);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ActiveWorkspaceGroupChanged();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ActiveWorkspaceChanged();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ActiveTableLayoutChanged();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void MessageConfirmed([In] int lMessageId, [In] OrgDataShowMessageEnum Response);
        /// <summary>
        /// CommandAvailableEx sits after MessageConfirmed and so takes the final slot, while its
        /// dispatch counterpart uses DispId 11.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void CommandAvailableEx([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbAvailable, [In, Out] ref bool pbDontCare);
    }

    /// <summary>
    /// These have the same parameter lists as the ApplicationEventsDisp delegates and differ only
    /// in name.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_ActiveTableLayoutChangedEventHandler();
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_ActiveWorkspaceChangedEventHandler();
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_ActiveWorkspaceGroupChangedEventHandler();
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_CommandAvailableEventHandler([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbAvailable);
    /// <summary>
    /// As in the other CommandAvailableEx delegate, only pbAvailable carries a value in, and every
    /// handler must set pbDontCare.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_CommandAvailableExEventHandler([In] OrgDataCommandEnum CommandId, [In, Out] ref bool pbAvailable, out bool pbDontCare);
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_CommandEventHandler([In] OrgDataCommandEnum CommandId, out bool pbProceed);
    /// <summary>
    /// The message id arrives as a 32-bit int, the size of a COM long.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_MessageConfirmedEventHandler([In] int lMessageId, [In] OrgDataShowMessageEnum Response);
    /// <summary>
    /// Timer passes no arguments, so a handler gets no data from the event itself.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_TimerEventHandler();
}
