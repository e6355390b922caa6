/*
 * Lets .NET code walk a COM collection with foreach, through the runtime's COM interop.
 */
namespace SolsaNor {
    /// <summary>
    /// ComImport with this Guid binds the interface to an existing COM interface ID, so its members
    /// have no managed body.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("722D92E2-1CEF-4628-8AF5-084CEF8628E3")]
    [System.Runtime.InteropServices.TypeLibType((short)4304)]
    public interface _TAPIProviders : System.Collections.IEnumerable {
        /// <summary>
        /// DispId -4 is the standard COM new-enumerator ID, and the custom marshaler wraps the
        /// returned IEnumVARIANT as a .NET IEnumerator.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispId(-4)]
        [System.Runtime.InteropServices.TypeLibFunc((short)64)]
        [return: System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();
    }
}
