/*
 * Declares the COM dual interface for the Relation objects tied to one Table, which callers read
 * by count, by enumeration or by key.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// COM interop builds this interface's vtable only from the members declared here, so the
    /// collection members are listed again in slot order rather than taken from OrgDbCollection.
    /// </summary>
    [ComImport, Guid("4D58090B-408C-4E9F-85A5-E3274B98D3CE"), TypeLibType((short) (TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public interface RelatedRelations : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall)] get; }

        /// <summary>
        /// DispId -4 is DISPID_NEWENUM, and the custom marshaler wraps the returned IEnumVARIANT as
        /// an IEnumerator so that foreach works from managed code.
        /// </summary>
        [TypeLibFunc((short) 1), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030000)]
        void Refresh();

        [DispId(0x60040000)]
        Table Parent { [DispId(0x60040000), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0)]
        Relation this[[MarshalAs(UnmanagedType.Struct), In] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
