/*
 * Declares a hidden dual COM interface for read and transaction calls. The runtime forwards each
 * call through the vtable to the COM object, so declaration order fixes slot order. A failing
 * HRESULT surfaces as a .NET exception, not as a return value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("C31559D3-F5E1-44EE-A6F9-C907A1198B54")]
    public interface _Access
    {
        [DispId(0x60010001)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeginRead();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x60010002)]
        void EndRead();
        /// <summary>
        /// Flagged restricted and hidden, so browsers and scripting hosts skip it. It still holds
        /// its vtable slot and must stay in place.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x60010003)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeginTransaction1();
        [DispId(0x60010004)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Commit();
        [DispId(0x60010005)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Rollback();
        /// <summary>
        /// bLockNow may be omitted. DefaultParameterValue then passes false.
        /// </summary>
        [DispId(0x60010008)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeginTransaction([In, Optional, DefaultParameterValue(false)] bool bLockNow);
    }
}
