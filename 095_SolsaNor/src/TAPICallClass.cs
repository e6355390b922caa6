/*
 * Exposes a COM-imported coclass in which every member is an extern declaration with no managed
 * body. The runtime forwards each call through the _TAPICall and TAPICall interfaces to the COM
 * object. Each get_ and set_ pair shares one DispId, so the pair forms the two accessors of a
 * single COM property: InternalCall, ConnectedID, Origin or Tag. Strings cross as BSTRs and object
 * values as VARIANTs. Parameters marked In and Out are passed by reference, so the COM side can
 * write back into the caller's variable.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace SolsaNor
{
    [DefaultMember("Key"), ComImport, Guid("21438D75-8D4B-467B-8A8F-D6F8228C4EEE"), ClassInterface(ClassInterfaceType.None)]
    public partial class TAPICallClass : _TAPICall, TAPICall
    {
        /// <summary>
        /// The getter and setter use the same DispId, and that shared id is what binds them into
        /// one property. Changing one DispId without the other would split the property in two.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027136)]
        public virtual extern bool get_InternalCall();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027136)]
        public virtual extern void set_InternalCall([In, Out] ref bool p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027109)][return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_ConnectedID();
        /// <summary>
        /// The setter takes its value by ref with In and Out. The COM object receives the caller's
        /// variable, and any change it makes is copied back after the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027109)]
        public virtual extern void set_ConnectedID([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809414)]
        public virtual extern bool LineAccept([In, MarshalAs(UnmanagedType.BStr), Optional] string UserUserInfo);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809415)]
        public virtual extern bool LineAnswer([In, MarshalAs(UnmanagedType.BStr), Optional] string UserUserInfo);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809416)]
        public virtual extern bool LineBlindTransfer([In, MarshalAs(UnmanagedType.BStr)] string DestAddress, [In, Out, Optional] ref int DestCountryCode);
        /// <summary>
        /// When TransferMode is omitted it defaults to LINETRANSFERMODE_TRANSFER. ActiveCall is
        /// optional and is marshalled as a COM interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809417)]
        public virtual extern bool LineCompleteTransfer([In, MarshalAs(UnmanagedType.Interface), Optional] TAPICall ActiveCall, [In] eTAPILineTransferMode TransferMode = eTAPILineTransferMode.LINETRANSFERMODE_TRANSFER);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809419)]
        public virtual extern bool LineDial([In, MarshalAs(UnmanagedType.BStr)] string DestAddress, [In, Out, Optional] ref int DestCountryCode);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809420)]
        public virtual extern bool LineDrop([In, MarshalAs(UnmanagedType.BStr), Optional] string UserUserInfo, [In, Out, Optional] ref bool bDebug);
        /// <summary>
        /// Digits is required. When omitted, DigitMode defaults to LINEDIGITMODE_DTMF and Duration
        /// defaults to 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809421)]
        public virtual extern bool LineGenerateDigits([In, MarshalAs(UnmanagedType.BStr)] string Digits, [In] eTAPILineDigitMode DigitMode = eTAPILineDigitMode.LINEDIGITMODE_DTMF, [In] int Duration = 0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809422)]
        public virtual extern bool LineHold([In, Out, Optional] ref bool bDebug);
        /// <summary>
        /// Most operations here report a bool, but this one returns a BSTR string from the COM
        /// object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809424)][return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string LinePark([In, MarshalAs(UnmanagedType.BStr), Optional] string Address);
        /// <summary>
        /// DestAddress is passed by ref with In and Out, so the COM side may replace the caller's
        /// string before the call returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809426)]
        public virtual extern bool LineRedirect([In, Out, MarshalAs(UnmanagedType.BStr)] ref string DestAddress, [In, Out, Optional] ref int DestCountryCode);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809427)]
        public virtual extern bool LineSecureCall();
        /// <summary>
        /// The result comes back as a VARIANT and is unmarshalled into a plain object, whose
        /// runtime type depends on what the COM method puts in it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809428)][return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object LineSendUserUserInfo([In, Out, MarshalAs(UnmanagedType.BStr)] ref string UserUserInfo);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809430)]
        public virtual extern bool LineStartTransfer([In, Out, MarshalAs(UnmanagedType.BStr)] ref string DestAddress, [In, Out, Optional] ref int DestCountryCode);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809431)]
        public virtual extern bool LineSwapHold([In, MarshalAs(UnmanagedType.Interface), Optional] TAPICall ActiveCall);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809432)]
        public virtual extern bool LineUnHold();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027090)]
        public virtual extern eTAPILineCallOrigin get_Origin();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027090)]
        public virtual extern void set_Origin([In, Out] ref eTAPILineCallOrigin p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809434)]
        public virtual extern void Refresh();
        /// <summary>
        /// Tag is marshalled as a VARIANT, so it can hold any value that converts to one, and the
        /// getter hands it back as an object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027076)][return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_Tag();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027076)]
        public virtual extern void set_Tag([In, Out, MarshalAs(UnmanagedType.Struct)] ref object p0);
        /// <summary>
        /// This method returns an int, not a bool like UpdateCallStatus below.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809437)]
        public virtual extern int UpdateCallInfo();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809438)]
        public virtual extern bool UpdateCallStatus();
        /// <summary>
        /// FetchInfosfromTAPI is optional and defaults to false. Because it is passed by ref, the
        /// COM side can change the value the caller passes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809442)]
        public virtual extern void AutoSetLine([In, Out, Optional, DefaultParameterValue(false)] ref bool FetchInfosfromTAPI);
    }
}
