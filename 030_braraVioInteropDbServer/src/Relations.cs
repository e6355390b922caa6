/*
 * Declares the COM dual interface for a Database's collection of Relation objects. It has the
 * count, enumerator, refresh and keyed-indexer members that RelatedRelations also declares, and
 * adds Create, IsItem and IndexOfItem.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("73DB935B-920A-448B-88ED-0E33D060E29F"), TypeLibType((short) (TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public interface Relations : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall)] get; }

        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 1), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();

        [DispId(0x60030000), MethodImpl(MethodImplOptions.InternalCall)]
        void Refresh();

        [DispId(0x60040000)]
        Database Parent { [DispId(0x60040000), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// varItem crosses as a VARIANT, so the indexer accepts whatever key type the server
        /// handles, and IsItem and IndexOfItem take the same kind of key.
        /// </summary>
        [DispId(0)]
        Relation this[[MarshalAs(UnmanagedType.Struct), In] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// bPrimary is optional and defaults to true, so a caller that omits it asks for a primary
        /// relation. The master and detail tables come from the two Index arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Relation Create([MarshalAs(UnmanagedType.Interface), In] Index pMasterIndex, [MarshalAs(UnmanagedType.Interface), In] Index pDetailIndex, [In] bool bPrimary = true);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040003)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040004)]
        int IndexOfItem([MarshalAs(UnmanagedType.Struct), In] object varItem);
    }
}
