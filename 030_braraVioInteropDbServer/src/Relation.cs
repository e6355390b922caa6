/*
 * Declares the COM dual interface for one Relation, which links a master table and index to a
 * detail table and index. These four ends can only be read through this interface. The Primary
 * flag and Comment can be written, the owning Relations collection and a Properties set can be
 * reached, and Drop sends a call to the server object.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("ADC6EFAB-0B3E-45BE-8021-CEEA02EDA435"), TypeLibType((short) (TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable))]
    public interface Relation
    {
        /// <summary>
        /// TypeLibFunc value 1 is FRestricted, which keeps _Oid away from macro-language callers.
        /// </summary>
        [DispId(0x60020000)]
        string _Oid { [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) 1)][return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(0x60020001)]
        Relations Parent { [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020002)]
        void Drop();

        /// <summary>
        /// The table and index getters have no setters, so a relation's ends cannot be reassigned
        /// here; they are chosen by the Index arguments given to Relations.Create.
        /// </summary>
        [DispId(0x60020003)]
        Table MasterTable { [DispId(0x60020003), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0x60020004)]
        Index MasterIndex { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0x60020005)]
        Table DetailTable { [DispId(0x60020005), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(0x60020006)]
        Index DetailIndex { [DispId(0x60020006), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// Primary is the writable part of the link: Relations.Create gives it a starting value,
        /// and this setter can change that value later.
        /// </summary>
        [DispId(0x60020007)]
        bool Primary { [DispId(0x60020007), MethodImpl(MethodImplOptions.InternalCall)] get; [param: In]
[DispId(0x60020007), MethodImpl(MethodImplOptions.InternalCall)] set; }

        [DispId(0x60020009)]
        string SqlExpression { [DispId(0x60020009), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(0x6002000a)]
        Properties Properties { [DispId(0x6002000a), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// Both accessors are flagged hidden and restricted, so type-library browsers and macro
        /// languages do not list Comment, but early-bound managed code can still call it.
        /// </summary>
        [DispId(0x6002000b)]
        string Comment { [DispId(0x6002000b), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc((short) ((TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted)))][return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr), In]
[TypeLibFunc((short) ((TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted))), DispId(0x6002000b), MethodImpl(MethodImplOptions.InternalCall)] set; }

        [DispId(0x6002000d)]
        int ItemIndex { [DispId(0x6002000d), MethodImpl(MethodImplOptions.InternalCall)] get; }
    }
}
