/*
 * Declares a hidden dual COM interface that checks expression strings and builds ParserRequest
 * objects from them. The runtime forwards each call through the vtable, so member order must stay
 * as declared.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("45BBD609-8E31-4A72-BA7A-0849A3BC1FF6")]
    public partial interface _Parser
    {
        /// <summary>
        /// Restricted and hidden, so scripting hosts do not see it. CreateRequest below takes the
        /// same expression plus an Options value.
        /// </summary>
        [DispId(0x60010001)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest CreateRequest1([In, MarshalAs(UnmanagedType.BStr)] string bstrExpr);
        /// <summary>
        /// The int is the method's own result, and plErrorNumber is a separate out value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010005)]
        int CheckExpression([In, MarshalAs(UnmanagedType.BStr)] string bstrExpr, [Optional] out int plErrorNumber);
        /// <summary>
        /// Options defaults to ORGDB_CREATEREQUEST_NORMAL when omitted.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010006)]
        ParserRequest CreateRequest([In, MarshalAs(UnmanagedType.BStr)] string bstrExpr, [In] OrgDbCreateRequestEnum Options = OrgDbCreateRequestEnum.ORGDB_CREATEREQUEST_NORMAL);
    }
}
