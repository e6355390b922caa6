/*
 * Declares a COM coclass marked FCanCreate, so it can be constructed directly. It carries the
 * Init, UnInit and PrepareShutdown methods, a request-recipient registration and a TraceCallbacks
 * property. Its events come from the __TAPI source interface through __TAPI_Event.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace SolsaNor
{
    [Guid("CDF3A322-85CB-4E34-A47E-D6350D79F16F"), ClassInterface(ClassInterfaceType.None), ComSourceInterfaces("SolsaNor.__TAPI\0\0"), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport]
    public partial class TAPIClass : _TAPI, TAPI, __TAPI_Event
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809354)]
        public virtual extern void PrepareShutdown();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809356)]
        public virtual extern bool Init();
        /// <summary>
        /// Both arguments are optional ref parameters. When omitted, dwRequestMode defaults to
        /// LINEREQUESTMODE_MAKECALL and bEnable defaults to true.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809383)]
        public virtual extern bool RegisterRequestRecipient([In, Out, Optional, DefaultParameterValue(eTAPILineRequestMode.LINEREQUESTMODE_MAKECALL)] ref eTAPILineRequestMode dwRequestMode, [In, Out, Optional, DefaultParameterValue(true)] ref bool bEnable);
        /// <summary>
        /// TraceCallbacks is one COM property: its getter and setter share a DispId, and the setter
        /// passes its bool by ref.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027072)]
        public virtual extern bool get_TraceCallbacks();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027072)]
        public virtual extern void set_TraceCallbacks([In, Out] ref bool p0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809384)]
        public virtual extern bool UnInit();
    }
}
