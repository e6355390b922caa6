/*
 * Declares three COM dual interfaces: a login session, a sum expression, and the collection that
 * holds sum expressions. Every member is InternalCall, so the runtime forwards each call to the
 * COM object and runs no managed body. A SumExpressions collection hands out SumExpression items
 * through its indexer, Create and Append, and each item returns a SumExpressions through Parent.
 * Because these interfaces are ComImport, the declared member order fixes each vtable slot, while
 * the DispId values serve late-bound callers, so neither may be reordered or renumbered.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Session exposes only getters, so managed code can read session state but cannot change it
    /// through this interface.
    /// </summary>
    [ComImport, Guid("FBD2E8D3-03D3-4084-A6CA-95E6226D38F0"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface Session
    {
        /// <summary>
        /// FHidden keeps _Oid out of type-library browsers, but C# can still call it; the BStr
        /// result arrives as a managed string.
        /// </summary>
        [DispId(0x60020000)]
        string _Oid { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000), TypeLibFunc(TypeLibFuncFlags.FHidden)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Parent comes back as an interface pointer of type Sessions, not wrapped in a VARIANT.
        /// </summary>
        [DispId(0x60020001)]
        Sessions Parent { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020001)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// By the default COM rules a DateTime return is converted from an OLE DATE.
        /// </summary>
        [DispId(0x60020002)]
        DateTime LoginTime { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020002)] get; }
        [DispId(0x60020003)]
        User User { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020003)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// A bool on a COM interface is marshaled from VARIANT_BOOL by default, for Reading and
        /// Transacting alike.
        /// </summary>
        [DispId(0x60020004)]
        bool Reading { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)] get; }
        [DispId(0x60020005)]
        bool Transacting { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)] get; }
        [DispId(0x60020006)]
        int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020006)] get; }
    }

    /// <summary>
    /// Each of SumPrq, GroupByPrq, ConditionPrq and TitlePrq is split into a get_ method returning
    /// ParserRequest and a set_ method taking a VARIANT, both on one DispId. A single C# property
    /// cannot carry two different types, so the pair is declared as SpecialName methods.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual), Guid("138E380D-B475-4857-BB51-CED4D1831B73")]
    public interface SumExpression
    {
        [DispId(0x60020000)]
        SumExpressions Parent { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Drop takes no arguments; a failing HRESULT from the server is thrown as a COMException.
        /// </summary>
        [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall)]
        void Drop();
        /// <summary>
        /// Both Title accessors use DispId 0x60020002, as a COM property's get and put do.
        /// </summary>
        [DispId(0x60020002)]
        string Title { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020002)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020002)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// get_SumPrq pairs with set_SumPrq further down on DispId 0x60020004; the two sit apart
        /// because their vtable slots are apart.
        /// </summary>
        [DispId(0x60020004), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_SumPrq();
        /// <summary>
        /// SumPrq1 is write-only, restricted and hidden, and takes the ParserRequest interface
        /// pointer directly instead of a VARIANT.
        /// </summary>
        [DispId(0x60020005)]
        ParserRequest SumPrq1 { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// GroupByPrq follows the same getter, VARIANT setter and hidden interface setter pattern
        /// as SumPrq.
        /// </summary>
        [DispId(0x60020006), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_GroupByPrq();
        [DispId(0x60020007)]
        ParserRequest GroupByPrq1 { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020007), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        [DispId(0x60020008), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_ConditionPrq();
        [DispId(0x60020009)]
        ParserRequest ConditionPrq1 { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020009), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// When Options is omitted from Modify, Modify1, Create, Create1, Append or Append1, it
        /// defaults to ORGDB_SUM_NORMAL.
        /// </summary>
        [DispId(0x6002000a)]
        OrgDbSumEnum Options { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000a)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000a)] [param: In] set; }
        /// <summary>
        /// The three ParserRequest arguments are Optional interface parameters, so a C# caller may
        /// leave them out and null is passed.
        /// </summary>
        [DispId(0x6002000c), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
        void Modify1([In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqSum, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqGroupBy, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqCondition, [In] OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL);
        /// <summary>
        /// The SAFEARRAY of IDispatch elements comes back as a System.Array whose elements are
        /// typed as SumResult. A one-dimensional SAFEARRAY with a nonzero lower bound keeps that
        /// bound, so loops should use GetLowerBound and GetUpperBound rather than start at 0.
        /// </summary>
        [DispId(0x6002000d), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(SumResult))]
        Array Sum();
        /// <summary>
        /// UnmanagedType.Struct sends the object as a VARIANT; a ParserRequest passed here travels
        /// as a VARIANT holding an interface pointer.
        /// </summary>
        [DispId(0x60020004), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_SumPrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
        [DispId(0x60020006), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_GroupByPrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
        [DispId(0x60020008), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_ConditionPrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
        /// <summary>
        /// Modify is the VARIANT form of Modify1 on its own DispId; an omitted optional object
        /// argument is passed as Type.Missing, which reaches the server as a missing-parameter
        /// VARIANT.
        /// </summary>
        [DispId(0x60020011), MethodImpl(MethodImplOptions.InternalCall)]
        void Modify([In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestSum, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestGroupBy, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestCondition, [In] OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL);
        /// <summary>
        /// TitlePrq repeats the split get_ and set_ pattern, with both on DispId 0x60020012.
        /// </summary>
        [DispId(0x60020012), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_TitlePrq();
        [DispId(0x60020012), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_TitlePrq([In, MarshalAs(UnmanagedType.Struct)] object ppTitlePrq);
        [DispId(0x60020014)]
        string StaticTitle { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020014)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020014)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x60020016)]
        Properties Properties { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020016)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Both accessors of Comment are restricted and hidden, which hides them from browsers but
        /// not from C# callers.
        /// </summary>
        [DispId(0x60020017)]
        string Comment { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020017), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020017), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x60020019)]
        int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020019)] get; }
    }

    /// <summary>
    /// Count, GetEnumerator and Refresh are redeclared even though the interface derives from
    /// OrgDbCollection. ComImport inheritance does not carry base vtable slots into a derived
    /// interface, so these three must stay first and in this order. Their DispIds fall in separate
    /// ranges, 0x6002, 0x6003 and 0x6004, one per level.
    /// </summary>
    [ComImport, Guid("993868E8-D12D-426F-A12B-DB4FD6601D95"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface SumExpressions : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)] get; }
        /// <summary>
        /// DispId -4 is DISPID_NEWENUM, and the custom marshaler wraps the returned IEnumVARIANT as
        /// an IEnumerator, which lets foreach walk the collection.
        /// </summary>
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        System.Collections.IEnumerator GetEnumerator();
        [DispId(0x60030000), MethodImpl(MethodImplOptions.InternalCall)]
        void Refresh();
        [DispId(0x60040000)]
        Table Parent { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// DispId 0 makes this indexer the default member; varItem crosses as a VARIANT, so an int
        /// or a string alike is handed to the server to resolve.
        /// </summary>
        [DispId(0)]
        SumExpression this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [MethodImpl(MethodImplOptions.InternalCall), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Create1 and Append1 mirror Create and Append with interface-pointer arguments, and both
        /// are restricted and hidden.
        /// </summary>
        [DispId(0x60040002), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        SumExpression Create1([In] int lIndex, [In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqSum, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqGroupBy, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqCondition, [In] OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL);
        [DispId(0x60040003), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        SumExpression Append1([In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqSum, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqGroupBy, [In, Optional, MarshalAs(UnmanagedType.Interface)] ParserRequest pPrqCondition, [In] OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL);
        /// <summary>
        /// SetOrder passes the array by reference as a SAFEARRAY.
        /// </summary>
        [DispId(0x60040004), MethodImpl(MethodImplOptions.InternalCall)]
        void SetOrder([In] ref Array ppsaIndexes);
        /// <summary>
        /// Create takes an lIndex position, whereas Append takes none; both return the new
        /// SumExpression.
        /// </summary>
        [DispId(0x60040005), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        SumExpression Create([In] int lIndex, [In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestSum, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestGroupBy, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestCondition, [In] OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL);
        [DispId(0x60040006), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        SumExpression Append([In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestSum, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestGroupBy, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestCondition, [In] OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL);
        /// <summary>
        /// IsItem and IndexOfItem accept the same VARIANT key as the indexer.
        /// </summary>
        [DispId(0x60040007), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
        [DispId(0x60040008), MethodImpl(MethodImplOptions.InternalCall)]
        int IndexOfItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }
}
