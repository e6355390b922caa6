/*
 * Declares the COM collection of list columns as a dual interface derived from OrgCollection.
 * Count and GetEnumerator are declared again at the top because a ComImport interface does not
 * inherit its base's vtable slots; repeating the base members first keeps the slot order aligned.
 * Columns are read through the default Item indexer, created with Create at an integer index, and
 * located with IsItem and IndexOfItem, which take the same VARIANT argument as the indexer.
 */
namespace braraVio.Interop.Data {
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ListColumns
    /// </summary>
    [Guid("6FC79BD5-2555-40DC-AC1B-A0517BBED0B3")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface ListColumns : OrgCollection {
        /// <summary>
        /// Count
        /// </summary>
        [DispId(1610743808)]
        int Count {
            // This has the same DispId as OrgCollection.Count, so a late-bound call to Count
            // reaches the same member.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743808)]
            get;
        }

        /// <summary>
        /// GetEnumerator
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();

        /// <summary>
        /// Application
        /// </summary>
        [DispId(1610809344)]
        Application Application {
            // The collection's own members start at DispId 1610809344, a range separate from the
            // re-declared base members.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809344)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Parent
        /// </summary>
        [DispId(1610809345)]
        TableLayout Parent {
            // This returns the parent as a TableLayout interface pointer.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809345)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Item
        /// </summary>
        [DispId(0)]
        [IndexerName("Item")]
        ListColumn this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] {
            // DispId 0 makes this the default member. The object argument is marshaled as a
            // VARIANT, so an int, a string or another value may be passed, and the COM object
            // resolves it.
            [DispId(0), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Create
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809347)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ListColumn Create([In] int lIndex);

        /// <summary>
        /// CreateDefaultList
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809348)]
        void CreateDefaultList();

        /// <summary>
        /// Visible
        /// </summary>
        [DispId(1610809349)]
        bool Visible {
            // The property is read-only and returns a VARIANT_BOOL converted to bool.
            [DispId(1610809349), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// IsItem
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809350)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);

        /// <summary>
        /// IndexOfItem
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809351)]
        int IndexOfItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }
}
