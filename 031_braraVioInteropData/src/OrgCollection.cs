/*
 * Declares the hidden base collection interface that ListColumns derives from; it pairs a
 * read-only Count with a COM enumerator so a collection can be walked with foreach.
 */
namespace braraVio.Interop.Data {
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// OrgCollection
    /// </summary>
    [Guid("1AE60374-809D-4FE3-970D-CD906E2FF4B4")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface OrgCollection : IEnumerable {
        /// <summary>
        /// Count
        /// </summary>
        [DispId(1610743808)]
        int Count {
            // GetEnumerator below uses DispId -4 with a custom marshaler that wraps the COM
            // enumerator as a .NET IEnumerator, and new hides IEnumerable.GetEnumerator with that
            // marshaled version.
            [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)]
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
    }
}
