/*
 * Declares the COM view of a Verb collection owned by a Document. Every member is redeclared with
 * new over OrgDbCollection, because a COM interop interface must list its whole dual vtable
 * itself. The runtime forwards each call to the COM object in declaration order, so the members
 * must not be reordered.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;

namespace braraVio.Interop.DbServer
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("0AAB02DB-794B-453D-8DA1-4140FDB72F65")]
    public interface Verbs : OrgDbCollection
    {
        [DispId(0x60020000)]
        new int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] get; }
        /// <summary>
        /// DispId -4 marks the standard enumerator member. The custom marshaler wraps the returned
        /// IEnumVARIANT as an IEnumerator, so foreach works.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(EnumeratorToEnumVariantMarshaler))]
        new IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60030000)]
        new void Refresh();
        [DispId(0x60040000)]
        new Document Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// DispId 0 makes this indexer the default member. Its key crosses as a VARIANT, the same
        /// form IsItem and IndexOfItem take.
        /// </summary>
        [DispId(0)]
        new Verb this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040002)]
        new bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040003)]
        new int IndexOfItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }
}
