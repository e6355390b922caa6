/*
 * Declares managed views of COM dual interfaces so .NET code can drive a COM component's timer,
 * root object, lines, calls, forward lists and several collections. No member has a managed body:
 * each is an InternalCall that the runtime's COM interop forwards to the underlying object,
 * marshaling strings as BSTR and object values as VARIANT. Scalar properties appear as get_/set_
 * method pairs sharing one DispId, and each of the four IEnumerable interfaces exposes its items
 * through GetEnumerator at DispId -4. Early-bound calls on dual interfaces use vtable slots in
 * declaration order, so member order and Guid values must match the component's type library.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace SolsaNor
{
	/// <summary>
	/// The Guid is the interface ID used in QueryInterface; if it differs from the type library's,
	/// casting the runtime callable wrapper to this interface throws InvalidCastException. The
	/// flags describe a hidden dual interface that derives from IDispatch and has a fixed member
	/// set.
	/// </summary>
	[ComImport]
	[Guid("0497E9D4-FA90-4E5A-A716-561549BEA9AF")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _APITimer
	{
		/// <summary>
		/// The object crosses as an IDispatch pointer by reference, so the callee may replace the
		/// caller's variable. Because it is Optional, callers may leave it out.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809349)]
		void StartTimer([In][Out][Optional][MarshalAs(UnmanagedType.IDispatch)] ref object ObjectToKeepAlive);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809350)]
		void StopTimer();
	}
}
namespace SolsaNor
{
	[ComImport]
	[Guid("F3768F26-D2B7-4D98-801A-5E0EA1D0B0A2")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public partial interface _TAPI
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809354)]
		void PrepareShutdown();
		/// <summary>
		/// The bool is the component's own success flag. A failing HRESULT is thrown as a
		/// COMException because PreserveSig is not set, so callers must handle both outcomes.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809356)]
		bool Init();
		/// <summary>
		/// Omitting the arguments sends LINEREQUESTMODE_MAKECALL and true. Because both are by
		/// reference, the callee can write new values back into the caller's variables.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809383)]
		bool RegisterRequestRecipient([In][Out][Optional][DefaultParameterValue(eTAPILineRequestMode.LINEREQUESTMODE_MAKECALL)] ref eTAPILineRequestMode dwRequestMode, [In][Out][Optional][DefaultParameterValue(true)] ref bool bEnable);
		/// <summary>
		/// The getter and setter share DispId 1745027072, which is how late binding pairs them as
		/// one TraceCallbacks property.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027072)]
		bool get_TraceCallbacks();
		/// <summary>
		/// Like every setter in these interfaces, the value is passed by reference, so the
		/// component can change the variable supplied.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027072)]
		void set_TraceCallbacks([In][Out] ref bool p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809384)]
		bool UnInit();
	}
}
namespace SolsaNor
{
	/// <summary>
	/// The only member redeclares GetEnumerator with new, so foreach over this interface reaches
	/// the COM enumerator rather than an unmarshaled IEnumerable call.
	/// </summary>
	[ComImport]
	[Guid("BE752BE1-D487-4E7C-9746-7182A2AB9CC6")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _TAPIApplications : IEnumerable
	{
		/// <summary>
		/// DispId -4 is the standard COM new-enum identifier, which returns an IEnumVARIANT;
		/// EnumeratorToEnumVariantMarshaler wraps it as a managed IEnumerator. The marshaler is
		/// named by an assembly-qualified string, so a load failure shows up at call time, not at
		/// compile time.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(-4)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[TypeLibFunc(TypeLibFuncFlags.FHidden)]
		new IEnumerator GetEnumerator();
	}
}
namespace SolsaNor
{
	[ComImport]
	[Guid("CF970285-6C2C-4296-A188-36D1AE4BD50D")]
	[DefaultMember("Key")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public partial interface _TAPICall
	{
		/// <summary>
		/// DefaultMember("Key") on this interface makes late-bound default-member access resolve to
		/// a member named Key.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027136)]
		bool get_InternalCall();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027136)]
		void set_InternalCall([In][Out] ref bool p0);
		/// <summary>
		/// The result is unmarshaled from a BSTR; a null BSTR arrives as null, not as an empty
		/// string.
		/// </summary>
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027109)]
		string get_ConnectedID();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027109)]
		void set_ConnectedID([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809414)]
		bool LineAccept([In][Optional][MarshalAs(UnmanagedType.BStr)] string UserUserInfo);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809415)]
		bool LineAnswer([In][Optional][MarshalAs(UnmanagedType.BStr)] string UserUserInfo);
		/// <summary>
		/// DestAddress is passed by value and cannot come back changed, but the optional
		/// DestCountryCode is by reference and may be overwritten by the component.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809416)]
		bool LineBlindTransfer([In][MarshalAs(UnmanagedType.BStr)] string DestAddress, [In][Out][Optional] ref int DestCountryCode);
		/// <summary>
		/// ActiveCall is typed as the TAPICall class but passed as an interface pointer from its
		/// wrapper. TransferMode falls back to LINETRANSFERMODE_TRANSFER when omitted.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809417)]
		bool LineCompleteTransfer([In][Optional][MarshalAs(UnmanagedType.Interface)] TAPICall ActiveCall, [In] eTAPILineTransferMode TransferMode = eTAPILineTransferMode.LINETRANSFERMODE_TRANSFER);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809419)]
		bool LineDial([In][MarshalAs(UnmanagedType.BStr)] string DestAddress, [In][Out][Optional] ref int DestCountryCode);
		/// <summary>
		/// bDebug is an optional by-reference flag, as on LineHold, so the component may update the
		/// caller's variable.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809420)]
		bool LineDrop([In][Optional][MarshalAs(UnmanagedType.BStr)] string UserUserInfo, [In][Out][Optional] ref bool bDebug);
		/// <summary>
		/// Digits is required. DigitMode defaults to LINEDIGITMODE_DTMF and Duration to 0, and both
		/// are passed by value.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809421)]
		bool LineGenerateDigits([In][MarshalAs(UnmanagedType.BStr)] string Digits, [In] eTAPILineDigitMode DigitMode = eTAPILineDigitMode.LINEDIGITMODE_DTMF, [In] int Duration = 0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809422)]
		bool LineHold([In][Out][Optional] ref bool bDebug);
		/// <summary>
		/// Unlike most call operations, this returns a BSTR string rather than a success flag.
		/// </summary>
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809424)]
		string LinePark([In][Optional][MarshalAs(UnmanagedType.BStr)] string Address);
		/// <summary>
		/// Unlike LineBlindTransfer, DestAddress is by reference here, so the component may rewrite
		/// the caller's string.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809426)]
		bool LineRedirect([In][Out][MarshalAs(UnmanagedType.BStr)] ref string DestAddress, [In][Out][Optional] ref int DestCountryCode);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809427)]
		bool LineSecureCall();
		/// <summary>
		/// The result is a VARIANT converted to object. Its runtime type depends on what the
		/// component returns, so test it before casting.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Struct)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809428)]
		object LineSendUserUserInfo([In][Out][MarshalAs(UnmanagedType.BStr)] ref string UserUserInfo);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809430)]
		bool LineStartTransfer([In][Out][MarshalAs(UnmanagedType.BStr)] ref string DestAddress, [In][Out][Optional] ref int DestCountryCode);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809431)]
		bool LineSwapHold([In][Optional][MarshalAs(UnmanagedType.Interface)] TAPICall ActiveCall);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809432)]
		bool LineUnHold();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027090)]
		eTAPILineCallOrigin get_Origin();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027090)]
		void set_Origin([In][Out] ref eTAPILineCallOrigin p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809434)]
		void Refresh();
		/// <summary>
		/// Tag carries a VARIANT in both directions, so any value convertible to a VARIANT can be
		/// stored and read back. The line interface has its own Tag under a different DispId.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Struct)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027076)]
		object get_Tag();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027076)]
		void set_Tag([In][Out][MarshalAs(UnmanagedType.Struct)] ref object p0);
		/// <summary>
		/// Returns an int, unlike the bool results of UpdateCallStatus and the line's Update
		/// methods, so it cannot be read as a plain success flag.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809437)]
		int UpdateCallInfo();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809438)]
		bool UpdateCallStatus();
		/// <summary>
		/// FetchInfosfromTAPI defaults to false when omitted, and being by reference it may be
		/// changed by the callee.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809442)]
		void AutoSetLine([In][Out][Optional][DefaultParameterValue(false)] ref bool FetchInfosfromTAPI);
	}
}
namespace SolsaNor
{
	[ComImport]
	[Guid("393BC6C3-93DA-4DED-999E-1433DC60D1A1")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _TAPICalls : IEnumerable
	{
		/// <summary>
		/// Has the same enumeration shape as the other collections: a hidden GetEnumerator at
		/// DispId -4, adapted by the custom marshaler.
		/// </summary>
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(-4)]
		[TypeLibFunc(TypeLibFuncFlags.FHidden)]
		new IEnumerator GetEnumerator();
	}
}
namespace SolsaNor
{
	[ComImport]
	[Guid("73446999-62EA-4BFB-AFB1-12397CAFD235")]
	[DefaultMember("Key")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public partial interface _TAPILine
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809464)]
		bool LineClose();
		/// <summary>
		/// hwndOwner is an optional by-reference int, so a window handle must be converted to a
		/// 32-bit value before it is passed.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809465)]
		bool LineConfigDialog([In][Out][Optional] ref int hwndOwner);
		/// <summary>
		/// All three arguments are by reference, so each must be a variable the component may
		/// overwrite. LocalCall defaults to false when omitted.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809466)]
		bool LineMakeCall([In][Out][MarshalAs(UnmanagedType.BStr)] ref string DestAddress, [In][Out][Optional] ref int DestCountryCode, [In][Out][Optional][DefaultParameterValue(false)] ref bool LocalCall);
		/// <summary>
		/// Both enums are passed by value and are not optional, so early-bound callers must supply
		/// them.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809467)]
		bool lineOpen([In] eTAPILineCallPrivilege Privileges, [In] eTAPILineMediaMode MediaModes);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809469)]
		bool LinePickUp([In][Out][MarshalAs(UnmanagedType.BStr)] ref string DestAddress);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809470)]
		bool LineReset();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809471)]
		bool LineCleanCalls();
		/// <summary>
		/// Both status masks are required by-reference enums; the component may write adjusted
		/// masks back into the caller's variables.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809472)]
		bool LineSetStatusMessages([In][Out] ref eTAPILineDevState LineStates, [In][Out] ref eTAPILineAddressState AddressStates);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809474)]
		bool LineUnPark([In][Out][MarshalAs(UnmanagedType.BStr)] ref string Address);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809475)]
		void RequestReset();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027086)]
		int get_StringCorrection();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027086)]
		void set_StringCorrection([In][Out] ref int p0);
		[return: MarshalAs(UnmanagedType.Struct)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027084)]
		object get_Tag();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027084)]
		void set_Tag([In][Out][MarshalAs(UnmanagedType.Struct)] ref object p0);
		/// <summary>
		/// TelephoneNumber crosses as a BSTR both ways, and the setter's ref parameter lets the
		/// caller's string variable be replaced.
		/// </summary>
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027083)]
		string get_TelephoneNumber();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027083)]
		void set_TelephoneNumber([In][Out][MarshalAs(UnmanagedType.BStr)] ref string p0);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809477)]
		bool UpdateAddressCaps();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809478)]
		bool UpdateAddressStatus();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809480)]
		bool UpdateDevCaps();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809481)]
		bool UpdateLineDevStatus();
	}
}
namespace SolsaNor
{
	[ComImport]
	[Guid("8E21A635-8A3F-48C3-92D6-F8C13F4C7B8D")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _TAPILineForwardList : IEnumerable
	{
		/// <summary>
		/// Adds one forwarding entry and returns an int. Every argument is by reference, and
		/// DestCountryCode defaults to 0 when omitted.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809349)]
		int AddEntry([In][Out] ref eTAPILineForwardMode ForwardMode, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string CallerAddress, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string DestAddress, [In][Out][Optional][DefaultParameterValue(0)] ref int DestCountryCode);
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809350)]
		void Clear();
		/// <summary>
		/// The result is a VARIANT whose type the component chooses. This NumRingsNoAnswer argument
		/// is a separate by-reference value from the NumRingsNoAnswer property declared below.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Struct)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(1610809352)]
		object lineForward([In][Out] ref bool AllAddresses, [In][Out] ref int NumRingsNoAnswer);
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[DispId(-4)]
		[TypeLibFunc(TypeLibFuncFlags.FHidden)]
		new IEnumerator GetEnumerator();
		/// <summary>
		/// Shares DispId 1745027072 with TraceCallbacks on _TAPI, which is allowed because DispIds
		/// are scoped to each interface.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027072)]
		int get_NumRingsNoAnswer();
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[SpecialName]
		[DispId(1745027072)]
		void set_NumRingsNoAnswer([In][Out] ref int p0);
	}
}
namespace SolsaNor
{
	[ComImport]
	[Guid("EB4F9B75-8A42-49BD-BD66-8CE40E229553")]
	[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDispatchable)]
	public interface _TAPILines : IEnumerable
	{
		/// <summary>
		/// Enumerating the lines goes through the same custom marshaler, so each item arrives as
		/// the object the COM enumerator yields.
		/// </summary>
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[TypeLibFunc(TypeLibFuncFlags.FHidden)]
		[DispId(-4)]
		new IEnumerator GetEnumerator();
	}
}
