/*
 * Declares managed views of COM dual interfaces for a parser's function collections and the custom
 * functions they hold. CoreFunctions and CustomFunctions are collections that return their Parent
 * parser and support enumeration, lookup by a VARIANT key, membership tests and index queries.
 * CustomFunctions can also Create a CustomFunction from source text. Each CustomFunction reports
 * its name, argument and return types and error details, and can be dropped from its Parent
 * collection. The order of members in each interface sets the vtable slots that early-bound calls
 * use, so members must not be reordered, inserted or removed.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    [ComImport]
    [Guid("0105FCB8-6BAF-43B4-89C5-4D3D4F687FDA")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface CoreFunctions : OrgDbCollection
    {
        /// <summary>
        /// Base collection members are declared again with new because a ComImport interface does
        /// not inherit its base's vtable slots. These declarations fill the first slots and must
        /// keep this order.
        /// </summary>
        [DispId(0x60020000)]
        new int Count { get; }
    
        /// <summary>
        /// DispId -4 is the standard COM enumerator id. The custom marshaler wraps the returned
        /// IEnumVARIANT as an IEnumerator, so foreach works from .NET.
        /// </summary>
        [DispId(-4)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    
        [DispId(0x60030000)]
        new void Refresh();
    
        [DispId(0x60040000)]
        new Parser Parent { [return: MarshalAs(UnmanagedType.Interface)] get; }
    
        /// <summary>
        /// DispId 0 makes this the default member, so late-bound callers can index the collection
        /// directly. The key crosses as a VARIANT, so any value a VARIANT can carry is passed
        /// through unchanged.
        /// </summary>
        [DispId(0)]
        CoreFunction this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [return: MarshalAs(UnmanagedType.Interface)] get; }
    
        [DispId(0x60040002)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    
        [DispId(0x60040003)]
        int IndexOfItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    [ComImport]
    [Guid("E360159B-BD36-4542-B450-D953664BFEF0")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface CustomFunction
    {
        /// <summary>
        /// The FHidden flag hides this from type browsers, but it stays callable through both the
        /// vtable and IDispatch.
        /// </summary>
        [DispId(0x60020000)]
        string _Oid
        {
            [TypeLibFunc(TypeLibFuncFlags.FHidden)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
    
        [DispId(0x60020001)]
        CustomFunctions Parent { [return: MarshalAs(UnmanagedType.Interface)] get; }
    
        [DispId(0x60020002)]
        void Drop();
    
        [DispId(0x60020003)]
        string Name { [return: MarshalAs(UnmanagedType.BStr)] get; }
    
        [DispId(0x60020004)]
        Array ArgumentTypes
        {
            // Returned as a SAFEARRAY whose elements are marshaled as OrgDbValTypesEnum records.
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_RECORD, SafeArrayUserDefinedSubType=typeof(OrgDbValTypesEnum))]
            get;
        }
    
        [DispId(0x60020005)]
        OrgDbValTypesEnum ReturnType { get; }
    
        [DispId(0x60020006)]
        string SourceCode
        {
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            // The setter shares the getter's DispId, as COM property get/put pairs do.
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
    
        [DispId(0x60020008)]
        int ErrorNumber { get; }
    
        [DispId(0x60020009)]
        int ErrorPosition { get; }
    
        [DispId(0x6002000a)]
        Array ArgumentNames
        {
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            get;
        }
    
        [DispId(0x6002000b)]
        Properties Properties { [return: MarshalAs(UnmanagedType.Interface)] get; }
    
        [DispId(0x6002000c)]
        string Comment
        {
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
    
        [DispId(0x6002000e)]
        int ItemIndex { get; }
    }

    [ComImport]
    [Guid("B9286FCF-8D87-4E87-846B-CAE11DA1B97E")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface CustomFunctions : OrgDbCollection
    {
        /// <summary>
        /// These are declared again for the same reason as in CoreFunctions, and their slot order
        /// must match the base interface.
        /// </summary>
        [DispId(0x60020000)]
        new int Count { get; }
    
        [DispId(-4)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    
        [DispId(0x60030000)]
        new void Refresh();
    
        [DispId(0x60040000)]
        new Parser Parent { [return: MarshalAs(UnmanagedType.Interface)] get; }
    
        /// <summary>
        /// This default member returns a CustomFunction for a VARIANT key.
        /// </summary>
        [DispId(0)]
        CustomFunction this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [return: MarshalAs(UnmanagedType.Interface)] get; }
    
        /// <summary>
        /// The source text crosses as a BSTR, and the new function comes back as an interface
        /// pointer.
        /// </summary>
        [DispId(0x60040002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CustomFunction Create([MarshalAs(UnmanagedType.BStr), In] string bstrSourceCode);
    
        [DispId(0x60040003)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    
        [DispId(0x60040004)]
        int IndexOfItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }
}
