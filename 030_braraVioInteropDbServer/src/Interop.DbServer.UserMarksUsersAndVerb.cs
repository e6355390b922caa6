/*
 * Declares managed views of a COM server's user mark expressions, user marks, users and a verb, so
 * .NET code can call them through runtime callable wrappers. Every member is InternalCall and
 * carries a DispId, so a call goes either through the vtable, whose slot order follows the
 * declaration order here, or through IDispatch by id. The three collections share a pattern:
 * Count, an enumerator, Refresh, Parent, a VARIANT-keyed default indexer, creation methods, and
 * IsItem/IndexOfItem lookups. Objects link upward through Parent: an expression to its
 * UserMarkExpressions, that collection and UserMarks to a Table, Users to a Database, and a Verb
 * to its Verbs.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Because the interface is ComImport and dual, member order is the vtable layout: moving,
    /// inserting or removing a member shifts every later slot, and vtable calls then land on the
    /// wrong method.
    /// </summary>
    [ComImport, Guid("B5445A6B-D317-4BB1-8B22-2CF741EC7FC9"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface UserMarkExpression
    {
        /// <summary>
        /// The property and its getter carry the same DispId, which is how COM ties the accessor to
        /// the property.
        /// </summary>
        [DispId(0x60020000)]
        UserMarkExpressions Parent {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020001)]
        void Drop();
        /// <summary>
        /// Getter and setter share DispId 0x60020002, so COM treats them as one read-write
        /// property; strings cross as BSTRs in both directions.
        /// </summary>
        [DispId(0x60020002)]
        string Title {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020002)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020002)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// ParserRequest is split into get_ParserRequest and set_ParserRequest, both at DispId
        /// 0x60020004, instead of one C# property. The getter returns an interface while the setter
        /// takes a VARIANT, and one property cannot have two types; SpecialName marks them as
        /// accessors.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_ParserRequest();
        /// <summary>
        /// Write-only, hidden and restricted setter with its own DispId that takes the
        /// ParserRequest interface directly rather than a VARIANT.
        /// </summary>
        [DispId(0x60020005)]
        ParserRequest ParserRequest1 {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [param: In, MarshalAs(UnmanagedType.Interface)]
            set;
        }
        /// <summary>
        /// Read and written as an interface pointer, unlike ParserRequest, so both accessors fit
        /// one C# property.
        /// </summary>
        [DispId(0x60020006)]
        Table MarkingTable {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020006)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020006)]
            [param: MarshalAs(UnmanagedType.Interface), In]
            set;
        }
        /// <summary>
        /// Hidden counterpart of Modify that takes the request as an interface. pMarkingTable is
        /// Optional without a default, so a C# caller that leaves it out passes null.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020008), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        void Modify1([MarshalAs(UnmanagedType.BStr), In] string bstrTitle, [MarshalAs(UnmanagedType.Interface), In] ParserRequest pParserRequest, [In, Optional, MarshalAs(UnmanagedType.Interface)] Table pMarkingTable);
        /// <summary>
        /// DefaultParameterValue makes Nav default to ORGDB_NAV_NORMAL for C# callers. The method
        /// gives back two values: the int return and plMarkedRecs through the out parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020009)]
        int Mark([Optional, DefaultParameterValue(OrgDbNavEnum.ORGDB_NAV_NORMAL), In] OrgDbNavEnum Nav, [Out, Optional] out int plMarkedRecs);
        /// <summary>
        /// Declaring the object as UnmanagedType.Struct marshals it as a VARIANT; a ParserRequest
        /// wrapper passed here crosses as a dispatch or unknown variant.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004), SpecialName]
        void set_ParserRequest([MarshalAs(UnmanagedType.Struct), In] object ppParserRequest);
        /// <summary>
        /// Same shape as Modify1 except that the request is a VARIANT, matching set_ParserRequest.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000b)]
        void Modify([MarshalAs(UnmanagedType.BStr), In] string bstrTitle, [MarshalAs(UnmanagedType.Struct), In] object varParserRequest, [Optional, MarshalAs(UnmanagedType.Interface), In] Table pMarkingTable);
        /// <summary>
        /// get_TitlePrq and set_TitlePrq share DispId 0x6002000c and are split for the same reason
        /// as ParserRequest: interface out, VARIANT in.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000c), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_TitlePrq();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000c), SpecialName]
        void set_TitlePrq([MarshalAs(UnmanagedType.Struct), In] object ppTitlePrq);
        [DispId(0x6002000e)]
        string StaticTitle {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000e)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000e)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// Read-only; no setter is declared, so the property cannot be replaced from managed code.
        /// </summary>
        [DispId(0x60020010)]
        Properties Properties {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020010)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// Both accessors are restricted and hidden, which hides them from type library browsers
        /// and scripting, yet C# code can still call them through this declaration.
        /// </summary>
        [DispId(0x60020011)]
        string Comment {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020011), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020011), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// Read-only int with no setter.
        /// </summary>
        [DispId(0x60020013)]
        int ItemIndex {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020013)]
            get;
        }
    }

    /// <summary>
    /// COM interop does not take vtable slots from a base .NET interface. Any members inherited
    /// from OrgDbCollection therefore have to be declared again here, ahead of this interface's
    /// own, in the same order.
    /// </summary>
    [ComImport, Guid("13CAF1E8-3EF0-4609-8EE1-861DFD8616DA"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface UserMarkExpressions : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)]
            get;
        }
        /// <summary>
        /// DispId -4 is the standard new-enumerator id. The custom marshaler wraps the returned
        /// IEnumVARIANT as an IEnumerator so foreach works; items arrive typed as object and need a
        /// cast to UserMarkExpression.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030000)]
        void Refresh();
        [DispId(0x60040000)]
        Table Parent {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040000)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// DispId 0 makes this the default member. The key is a VARIANT, so any value the server
        /// accepts can be passed; IsItem can check a key before indexing.
        /// </summary>
        [DispId(0)]
        UserMarkExpression this[[MarshalAs(UnmanagedType.Struct), In] object varItem] {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// Hidden variants of Create and Append that take the request as an interface. Create takes
        /// an lIndex while Append does not.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040002), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.Interface)]
        UserMarkExpression Create1([In] int lIndex, [In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [In, MarshalAs(UnmanagedType.Interface)] ParserRequest pParserRequest, [In, MarshalAs(UnmanagedType.Interface), Optional] Table pMarkingTable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040003), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.Interface)]
        UserMarkExpression Append1([MarshalAs(UnmanagedType.BStr), In] string bstrTitle, [MarshalAs(UnmanagedType.Interface), In] ParserRequest pParserRequest, [Optional, In, MarshalAs(UnmanagedType.Interface)] Table pMarkingTable);
        /// <summary>
        /// The indexes travel as a SAFEARRAY passed by reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040004)]
        void SetOrder([In] ref Array ppsaIndexes);
        /// <summary>
        /// Public form of Create1, with the request passed as a VARIANT like Modify.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040005)]
        [return: MarshalAs(UnmanagedType.Interface)]
        UserMarkExpression Create([In] int lIndex, [In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [MarshalAs(UnmanagedType.Struct), In] object varParserRequest, [Optional, In, MarshalAs(UnmanagedType.Interface)] Table pMarkingTable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040006)]
        [return: MarshalAs(UnmanagedType.Interface)]
        UserMarkExpression Append([In, MarshalAs(UnmanagedType.BStr)] string bstrTitle, [MarshalAs(UnmanagedType.Struct), In] object varParserRequest, [Optional, In, MarshalAs(UnmanagedType.Interface)] Table pMarkingTable);
        /// <summary>
        /// IsItem and IndexOfItem take the same VARIANT key as the indexer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040007)]
        bool IsItem([MarshalAs(UnmanagedType.Struct), In] object varItem);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040008)]
        int IndexOfItem([MarshalAs(UnmanagedType.Struct), In] object varItem);
    }

    /// <summary>
    /// Follows the UserMarkExpressions layout, with its own members numbered from DispId
    /// 0x60040002.
    /// </summary>
    [ComImport, Guid("F162B3EC-E75A-4D12-9DCB-0C14D5628F80"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface UserMarks : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)]
            get;
        }
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030000)]
        void Refresh();
        [DispId(0x60040000)]
        Table Parent {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040000)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(0)]
        UserMark this[[MarshalAs(UnmanagedType.Struct), In] object varItem] {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// Options defaults to ORGDB_USERMARKS_NORMAL, so Create("x") and Create("x",
        /// OrgDbUserMarksEnum.ORGDB_USERMARKS_NORMAL) make the same call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        UserMark Create([MarshalAs(UnmanagedType.BStr), In] string bstrTitle, [In] OrgDbUserMarksEnum Options = OrgDbUserMarksEnum.ORGDB_USERMARKS_NORMAL);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040003)]
        bool IsItem([MarshalAs(UnmanagedType.Struct), In] object varItem);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040004)]
        int IndexOfItem([MarshalAs(UnmanagedType.Struct), In] object varItem);
    }

    /// <summary>
    /// Same collection layout, but Parent here is a Database rather than a Table.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), ComImport, Guid("AE1DCC8D-CF86-468C-A25F-139556D07FA0")]
    public interface Users : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)]
            get;
        }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60030000)]
        void Refresh();
        [DispId(0x60040000)]
        Database Parent {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040000)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(0)]
        User this[[MarshalAs(UnmanagedType.Struct), In] object varItem] {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// Hidden creation method taking a bool flag that defaults to true; Create below takes an
        /// OrgDbUserActivityEnum instead, defaulting to ORGDB_USERACTIVITY_PERMANENT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040002), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.Interface)]
        User Create1([In, MarshalAs(UnmanagedType.BStr)] string bstrName, [In] bool bActive = true);
        /// <summary>
        /// Read-only; declared between Create1 and Create, and that position is part of the vtable
        /// layout.
        /// </summary>
        [DispId(0x60040003)]
        User CurrentUser {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040003)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040004)]
        [return: MarshalAs(UnmanagedType.Interface)]
        User Create([In, MarshalAs(UnmanagedType.BStr)] string bstrName, [In] OrgDbUserActivityEnum Activity = OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PERMANENT);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040005)]
        bool IsItem([MarshalAs(UnmanagedType.Struct), In] object varItem);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60040006)]
        int IndexOfItem([MarshalAs(UnmanagedType.Struct), In] object varItem);
    }

    /// <summary>
    /// Dual interface for one verb; its members are read-only apart from the two hidden Do methods.
    /// </summary>
    [ComImport, Guid("8E441849-4CEA-43A8-BC60-61D17C1F6FEB"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Verb
    {
        [DispId(0x60020000)]
        Verbs Parent {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// The enum crosses COM as its underlying integer value.
        /// </summary>
        [DispId(0x60020001)]
        OrgDbStdVerbsEnum Id {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020001)]
            get;
        }
        [DispId(0x60020002)]
        string DisplayName {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020002)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        /// <summary>
        /// Both Do methods are hidden and restricted. Do2 adds an Options argument that defaults to
        /// ORGDB_DOVERB_NORMAL when a C# caller omits it.
        /// </summary>
        [DispId(0x60020003), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        void Do1();
        [DispId(0x60020004), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
        void Do2([In] OrgDbDoVerbEnum Options = OrgDbDoVerbEnum.ORGDB_DOVERB_NORMAL);
        [DispId(0x60020005)]
        int ItemIndex {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020005)]
            get;
        }
    }
}
