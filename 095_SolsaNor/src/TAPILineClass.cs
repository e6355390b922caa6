/*
 * Declares a COM-imported coclass reached through _TAPILine and TAPILine, whose extern members the
 * runtime dispatches to the COM object. It has methods such as lineOpen, LineClose and
 * LineMakeCall, plus four Update methods that each return a bool. StringCorrection, Tag and
 * TelephoneNumber are COM properties, each formed by a get_ and set_ pair sharing a DispId.
 * DefaultMember names Key as the member that late-bound callers use when none is given.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace SolsaNor
{
    [DefaultMember("Key"), ComImport, ClassInterface(ClassInterfaceType.None), Guid("87D412CE-C005-4741-A39B-B91DB41F552D")]
    public partial class TAPILineClass : _TAPILine, TAPILine
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809464)]
        public virtual extern bool LineClose();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809465)]
        public virtual extern bool LineConfigDialog([In, Out, Optional] ref int hwndOwner);
        /// <summary>
        /// All three arguments are ref with In and Out, so the COM side may write new values back
        /// into each. DestAddress is required, DestCountryCode is optional, and LocalCall defaults
        /// to false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809466)]
        public virtual extern bool LineMakeCall([In, Out, MarshalAs(UnmanagedType.BStr)] ref string DestAddress, [In, Out, Optional] ref int DestCountryCode, [In, Out, Optional, DefaultParameterValue(false)] ref bool LocalCall);
        /// <summary>
        /// Unlike most members here that take arguments, this one receives Privileges and
        /// MediaModes as plain In values, not ref, so nothing is copied back to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809467)]
        public virtual extern bool lineOpen([In] eTAPILineCallPrivilege Privileges, [In] eTAPILineMediaMode MediaModes);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809469)]
        public virtual extern bool LinePickUp([In, Out, MarshalAs(UnmanagedType.BStr)] ref string DestAddress);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809470)]
        public virtual extern bool LineReset();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809471)]
        public virtual extern bool LineCleanCalls();
        /// <summary>
        /// Both state masks are passed by ref with In and Out, so the enum values the caller passes
        /// in may come back changed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809472)]
        public virtual extern bool LineSetStatusMessages([In, Out] ref eTAPILineDevState LineStates, [In, Out] ref eTAPILineAddressState AddressStates);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809474)]
        public virtual extern bool LineUnPark([In, Out, MarshalAs(UnmanagedType.BStr)] ref string Address);
        /// <summary>
        /// Unlike the Line methods beside it, RequestReset returns nothing, so the caller gets no
        /// success flag from it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809475)]
        public virtual extern void RequestReset();
        /// <summary>
        /// StringCorrection is a single COM int property, and its setter takes the value by ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027086)]
        public virtual extern int get_StringCorrection();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027086)]
        public virtual extern void set_StringCorrection([In, Out] ref int p0);
        /// <summary>
        /// Tag travels as a VARIANT and surfaces as a plain object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027084)][return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_Tag();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027084)]
        public virtual extern void set_Tag([In, Out, MarshalAs(UnmanagedType.Struct)] ref object p0);
        /// <summary>
        /// TelephoneNumber crosses as a BSTR in both directions, and the setter passes the caller's
        /// string by ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027083)][return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_TelephoneNumber();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027083)]
        public virtual extern void set_TelephoneNumber([In, Out, MarshalAs(UnmanagedType.BStr)] ref string p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809477)]
        public virtual extern bool UpdateAddressCaps();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809478)]
        public virtual extern bool UpdateAddressStatus();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809480)]
        public virtual extern bool UpdateDevCaps();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809481)]
        public virtual extern bool UpdateLineDevStatus();
    }
}
