/*
 * Declares the COM-imported dual interface through which managed code reads and writes one named
 * value held by the server, reaching it by dispatch ID or vtable slot. Each getter, setter and
 * method is an extern call into the COM object, so the order of members here fixes the vtable
 * layout and must stay matched to the server's type library.
 */
namespace braraVio.Interop.DbServer
{
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// DefaultMember("Value") and DispId 0 on Value make Value the default property, so late-bound
    /// callers that read the object itself get Value.
    /// </summary>
    [ComImport, DefaultMember("Value"), Guid("8625DEA7-F6EF-45BB-8AAC-29899E80BF39"), TypeLibType((short) (TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public interface Property
    {
        [DispId(0x60020000)]
        string _Oid { [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) TypeLibFuncFlags.FHidden)][return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(0x60020001)]
        Properties Parent { [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0x60020002), MethodImpl(MethodImplOptions.InternalCall)]
        void Drop();

        [DispId(0x60020003)]
        string Name { [DispId(0x60020003), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)] get; [param: In, MarshalAs(UnmanagedType.BStr)]
[DispId(0x60020003), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) ((TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted)))] set; }

        /// <summary>
        /// Value crosses as a VARIANT in both directions, so it can carry any automation type, and
        /// the setter passes that variant in only.
        /// </summary>
        [DispId(0)]
        object Value { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)] get; [param: MarshalAs(UnmanagedType.Struct), In]
[DispId(0), MethodImpl(MethodImplOptions.InternalCall)] set; }

        [DispId(0x60020007)]
        string Comment { [DispId(0x60020007), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) ((TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted)))][return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr), In]
[TypeLibFunc((short) ((TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted))), DispId(0x60020007), MethodImpl(MethodImplOptions.InternalCall)] set; }

        [DispId(0x60020009)]
        int ItemIndex { [DispId(0x60020009), MethodImpl(MethodImplOptions.InternalCall)] get; }
    }
}
