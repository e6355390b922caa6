/*
 * Declares a COM-imported list coclass with AddEntry, Clear and lineForward methods and a
 * NumRingsNoAnswer int property. Its enumerator lets foreach walk the list.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace SolsaNor
{
    [ClassInterface(ClassInterfaceType.None), Guid("BC978CF2-8B7A-4E8A-90CE-DC362EF51ECC"), ComImport]
    public class TAPILineForwardListClass : _TAPILineForwardList, TAPILineForwardList, IEnumerable
    {
        /// <summary>
        /// ForwardMode, CallerAddress and DestAddress are required ref arguments. DestCountryCode
        /// may be omitted, in which case it defaults to 0. The int result comes from the COM
        /// object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809349)]
        public virtual extern int AddEntry([In, Out] ref eTAPILineForwardMode ForwardMode, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string CallerAddress, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string DestAddress, [In, Out, Optional, DefaultParameterValue(0)] ref int DestCountryCode);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809350)]
        public virtual extern void Clear();
        /// <summary>
        /// Both arguments are required and passed by ref, and the result is a VARIANT returned as
        /// an object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1610809352)][return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object lineForward([In, Out] ref bool AllAddresses, [In, Out] ref int NumRingsNoAnswer);
        /// <summary>
        /// DispId -4 marks the COM enumerator, and the custom marshaler adapts its IEnumVARIANT to
        /// IEnumerator for foreach.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        [TypeLibFunc(TypeLibFuncFlags.FHidden), DispId(-4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public virtual extern IEnumerator GetEnumerator();
        /// <summary>
        /// This getter shares its DispId with the setter below, which makes NumRingsNoAnswer one
        /// property.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027072)]
        public virtual extern int get_NumRingsNoAnswer();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1745027072)]
        public virtual extern void set_NumRingsNoAnswer([In, Out] ref int p0);
    }
}
