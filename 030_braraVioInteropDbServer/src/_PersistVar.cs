/*
 * Declares a hidden dual COM interface whose DefaultMember is Value, so reflection calls with an
 * empty member name target Value. The runtime forwards each call through the vtable in declaration
 * order.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
    [ComImport]
    [Guid("66B65A96-228E-4C3E-8FF4-61516DA2186D"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), DefaultMember("Value")]
    public partial interface _PersistVar
    {
        [DispId(0x60010002)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Drop();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x6001000b)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_ParserRequest();
        /// <summary>
        /// varValue crosses as a VARIANT, while SelectIndex below takes a plain int index.
        /// </summary>
        [DispId(0x6001000f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Select([In, MarshalAs(UnmanagedType.Struct)] object varValue);
        [DispId(0x60010010), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SelectIndex([In] int lIndex);
        /// <summary>
        /// set_ParserRequest shares DispId 0x6001000b with get_ParserRequest but is declared after
        /// SelectIndex. Because vtable slots follow declaration order, it must not be moved next to
        /// the getter.
        /// </summary>
        [SpecialName, DispId(0x6001000b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_ParserRequest([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
    }
}
