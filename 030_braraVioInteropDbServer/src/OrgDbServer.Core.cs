// Declarations of the OrgDb server type library that the other files of this part refer to and
// that its callers use: the Server, Database, Table and Parser coclass interfaces and their
// default interfaces, the Fields/Indexes/Properties collections and the remaining item types.
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Because of CoClass, `new Database()` in C# creates a DatabaseClass object and returns it as
    /// this interface. The two base interfaces combine the property and method members of _Database
    /// with the add_/remove_ event methods, so one reference gives access to both.
    /// </summary>
    [ComImport, Guid("C8410554-3416-4E7D-8003-CDBB6EEEFC2F"), CoClass(typeof(DatabaseClass))]
    public interface Database : _Database, DatabaseEventsDisp_Event
    {
        // Whether the database's licence has the feature: 033 asks Database["OSDDSOCR"].
        bool this[[In, MarshalAs(UnmanagedType.BStr)] string bstrFeatureCode] { get; }
    }

    [ComImport, Guid("AAC36741-4782-4029-951A-EAB885745F3B"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public partial interface _Table
    {
        /// <summary>
        /// InternalCall with MethodCodeType.Runtime on each accessor means the runtime forwards the
        /// call to the COM object, and no managed body runs. Without an InterfaceType attribute the
        /// interface is dual, so calls go through the vtable in declaration order. Inserting,
        /// removing or reordering a member here shifts the slot of every later member.
        /// </summary>
        [DispId(0x60010001)]
        Tables Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010001)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Name is readable and writable, and the value crosses as a BSTR in both directions. The
        /// Name on Index, further down, has only a getter.
        /// </summary>
        [DispId(0x60010004)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010004)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010004)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// Fields and Indexes each return this table's collection, and that collection's own Parent
        /// property returns a Table again.
        /// </summary>
        [DispId(0x60010007)]
        Fields Fields { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010007)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010008)]
        Indexes Indexes { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010008)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010009)]
        int RecCount { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010009)] get; }
        [DispId(0x6001000A)]
        bool Eof { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001000A)] get; }
        [DispId(0x6001000C)]
        Table ActiveMaster { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001000C)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The Nav argument of each navigation and edit method defaults to ORGDB_NAV_NORMAL. C#
        /// writes that default into the caller's call site, so changing it here affects only
        /// callers that are recompiled.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010010)]
        void GoTop([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010011)]
        void GoBottom([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        /// <summary>
        /// Calling Skip() with no arguments sends lRecs = 1 and the normal navigation mode.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010012)]
        void Skip([In] int lRecs = 1, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        /// <summary>
        /// varKey is marshaled as a VARIANT, so any boxed value can be passed, and the server
        /// decides which kinds it accepts. The bool that comes back is the server's answer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010013)]
        bool Find([In, MarshalAs(UnmanagedType.Struct)] object varKey, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010014)]
        bool FindOid([In, MarshalAs(UnmanagedType.BStr)] string bstrOid, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        /// <summary>
        /// Write, Insert and Delete are paired with the CanWrite, CanInsert and CanDelete
        /// properties, and with the per-record CanWriteRecord and CanDeleteRecord properties. A
        /// caller can read these before it edits.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010018)]
        void Write([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010019)]
        void Insert([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001A)]
        void Delete([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [DispId(0x6001001B)]
        Field LastSaveErrorField { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001B)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The property and the get_DefaultRecord method below both carry the same DispId. The
        /// property's getter cannot take an argument, so bStrict can only be passed through the
        /// method form.
        /// </summary>
        [DispId(0x6001001C)]
        Array DefaultRecord { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001C)] get; }
        /// <summary>
        /// bStrict is [Optional] without a default value, so a C# caller that omits it sends false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001C)]
        Array get_DefaultRecord([In, Optional] bool bStrict);
        /// <summary>
        /// Record has only a setter, so C# can assign a VARIANT to it but cannot read it back
        /// through this property.
        /// </summary>
        [DispId(0x6001001D)]
        object Record { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001D)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(0x60010020)]
        string RecordOid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010020)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010020)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x60010033)]
        Properties Properties { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010033)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010034)]
        bool CanRead { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010034)] get; }
        [DispId(0x60010035)]
        bool CanWrite { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010035)] get; }
        /// <summary>
        /// The array is passed by reference with In and Out, so after the call the caller's
        /// variable may refer to a different array than the one it passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001004D)]
        void SetMarkedRecords([In, Out] ref Array ppsaMarkedRecords, [In] OrgDbUserMarksEnum Options = OrgDbUserMarksEnum.ORGDB_USERMARKS_NORMAL, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [DispId(0x60010053)]
        int VisibleRecCount { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010053)] get; }
        [DispId(0x60010058)]
        bool CanDelete { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010058)] get; }
        [DispId(0x6001005C)]
        RelatedRelations MasterRelations { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001005C)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6001005D)]
        RelatedRelations DetailRelations { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001005D)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010063)]
        bool CanInsert { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010063)] get; }
        /// <summary>
        /// Unlike GetValues below, lRecCount is required here, and only Options has a default.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010069)]
        Array GetValues3([In, Out] ref Array ppsaFieldsAndPrqs, [In] int lRecCount, [In] OrgDbGetValuesEnum Options = OrgDbGetValuesEnum.ORGDB_GETVALUES_NORMAL);
        [DispId(0x60010072)]
        bool CanWriteRecord { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010072)] get; }
        [DispId(0x60010073)]
        bool CanDeleteRecord { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010073)] get; }
        /// <summary>
        /// The SafeArray of VT_DISPATCH is typed with SumResult as its element type. The three
        /// request arguments are optional objects, so an omitted one is sent as Type.Missing, and
        /// Options defaults to ORGDB_SUM_NORMAL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010079)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(SumResult))]
        Array Sum([In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestSum, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestGroupBy, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestCondition, [In] OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL);
        /// <summary>
        /// If a caller omits lRecCount, -1 is sent. An omitted Options sends the enum's zero value,
        /// because [Optional] has no default for a value type. An omitted varPrqCondition sends
        /// Type.Missing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010083)]
        Array GetValues([In, Out] ref Array ppsaFieldsAndPrqs, [In, Optional, DefaultParameterValue(-1)] int lRecCount, [In, Optional] OrgDbGetValuesEnum Options, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varPrqCondition);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010087)]
        void SetFilterPrq([In, MarshalAs(UnmanagedType.Struct)] object varParserRequest, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        /// <summary>
        /// The getter returns a ParserRequest interface while the setter takes a VARIANT. A C#
        /// property must have one type, so both accessors are declared as SpecialName methods that
        /// share one DispId.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010088), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_FilterPrq();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010088), SpecialName]
        void set_FilterPrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);
    }

    /// <summary>
    /// Table has _Table's Guid but no CoClass, so C# cannot use `new Table()`. Instances come back
    /// from the server, for example through ActiveMaster or a Tables collection.
    /// TableEventsDisp_Event declares real events, so `+=` works on a Table.
    /// </summary>
    [ComImport, Guid("AAC36741-4782-4029-951A-EAB885745F3B")]
    public interface Table : _Table, TableEventsDisp_Event
    {
    }

    /// <summary>
    /// Parser also has no CoClass. Its MsgBox and ClientText events come from
    /// ParserEventsDisp_Event.
    /// </summary>
    [ComImport, Guid("45BBD609-8E31-4A72-BA7A-0849A3BC1FF6")]
    public interface Parser : _Parser, ParserEventsDisp_Event
    {
    }

    /// <summary>
    /// Access adds no event interface, so the only members of AccessClass reachable through this
    /// interface are those of _Access.
    /// </summary>
    [ComImport, Guid("C31559D3-F5E1-44EE-A6F9-C907A1198B54"), CoClass(typeof(AccessClass))]
    public interface Access : _Access
    {
    }

    /// <summary>
    /// Because of CoClass, `new PersistVar()` creates a PersistVarClass object. Its Changed event
    /// is reached through add_Changed and remove_Changed rather than `+=`.
    /// </summary>
    [ComImport, Guid("66B65A96-228E-4C3E-8FF4-61516DA2186D"), CoClass(typeof(PersistVarClass))]
    public interface PersistVar : _PersistVar, PersistVarEventsDisp_Event
    {
    }

    /// <summary>
    /// Fields, Properties, Indexes, GrantedPermissions and Sessions repeat Count and GetEnumerator
    /// under the same DispIds. Each declaration is a separate vtable layout, so none of them may be
    /// reordered to match another.
    /// </summary>
    [ComImport, Guid("46C95C62-99C1-4220-9C91-A197DEC7D2E1"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Fields : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] get; }
        /// <summary>
        /// DispId -4 is DISPID_NEWENUM. The custom marshaler turns the server's IEnumVARIANT into
        /// an IEnumerator, which is what lets `foreach` walk the collection.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0x60040000)]
        Table Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// DispId 0 makes this the default member. The key is sent as a VARIANT, so a string or a
        /// number can be passed, and the server resolves it to a Field.
        /// </summary>
        [DispId(0)]
        Field this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// lStringLength defaults to 0 when the caller omits it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Field Create([In, MarshalAs(UnmanagedType.BStr)] string bstrName, [In] OrgDbFieldTypesEnum Type, [In] int lStringLength = 0);
        /// <summary>
        /// IsItem takes the same VARIANT key as the indexer and answers whether that key names a
        /// member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040006)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    [ComImport, Guid("BE88E9BD-CB18-417B-AAF8-93852EAD40BA"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Properties : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0)]
        Property this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// An omitted varValue is sent as Type.Missing, which COM interop marshals as a VARIANT of
        /// type VT_ERROR carrying DISP_E_PARAMNOTFOUND.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Property Create([In, MarshalAs(UnmanagedType.BStr)] string bstrName, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varValue);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040003)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    [ComImport, Guid("CA7B12E8-1909-4C7C-93DC-C8F38C1A1E69"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public partial interface Index
    {
        [DispId(0x60020000)]
        Indexes Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Here Name has no setter, so an index cannot be renamed through this interface.
        /// </summary>
        [DispId(0x60020004)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020004)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    [ComImport, Guid("BB62EDE6-DCC8-4E97-84F5-8AEF9FFCF19B"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Indexes : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0x60040000)]
        Table Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0)]
        Index this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// ActiveIndex only reads the active index. It is changed through SetActiveIndex, which
        /// takes a VARIANT key, or through ActivateDefault.
        /// </summary>
        [DispId(0x60040002)]
        Index ActiveIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040002)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040003)]
        void SetActiveIndex([In, MarshalAs(UnmanagedType.Struct)] object varIndex, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040004)]
        void ActivateDefault([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60040005)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    [ComImport, Guid("80D343C6-4094-4D3A-A073-EE42DE624D57"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public partial interface License
    {
        [DispId(0x60020000)]
        Licenses Parent { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020001)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020001)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020002)]
        OrgDbLicenseType Type { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020002)] get; }
        /// <summary>
        /// The COM DATE value arrives as a .NET DateTime.
        /// </summary>
        [DispId(0x60020003)]
        DateTime ValidUntil { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020003)] get; }
        /// <summary>
        /// FeatureCodes is returned as a single BSTR, and the interface defines no structure for
        /// its contents.
        /// </summary>
        [DispId(0x60020004)]
        string FeatureCodes { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020004)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// IndexerName names the accessor get_UsersCount instead of get_Item. Activity defaults to
        /// ORGDB_USERACTIVITY_PERMANENT.
        /// </summary>
        [IndexerName("UsersCount")] [DispId(0x60020005)]
        int this[[In] OrgDbUserActivityEnum Activity = OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PERMANENT] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020005)] get; }
    }

    /// <summary>
    /// What a single licence of the database licenses (License.Type; 065's licence export reads it
    /// as flags): the server, a client, a temporary licence, a function (feature) or a site.
    /// </summary>
    [Flags]
    public enum OrgDbLicenseType
    {
        /// <summary>
        /// Zero sets no bit, so HasFlag(orgDbLtNotDefined) is true for every value. Test for this
        /// member with == instead.
        /// </summary>
        orgDbLtNotDefined = 0,
        /// <summary>
        /// Each named member is a distinct power of two, so members combine with |. For example,
        /// Server | Client = 3 and Client | Temp = 6.
        /// </summary>
        orgDbLtServer = 1,
        orgDbLtClient = 2,
        orgDbLtTemp = 4,
        orgDbLtFunction = 8,
        orgDbLtSite = 0x10
    }

    /// <summary>
    /// GrantedPermissions declares only Count, enumeration and a read-only indexer, with no Create
    /// or IsItem.
    /// </summary>
    [ComImport, Guid("2401FB7C-4F51-4BA7-8906-F38E1F473813"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface GrantedPermissions : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0)]
        Permission this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Sessions, like GrantedPermissions, is read-only here: Count, an enumerator and a default
    /// indexer that returns a Session.
    /// </summary>
    [ComImport, Guid("41611AB0-2AF8-4C15-AAD0-0433132F92F5"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Sessions : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(-4), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0)]
        Session this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// _Server is hidden in the type library, and callers use it through Server, which shares its
    /// Guid.
    /// </summary>
    [ComImport, Guid("64C256DF-D68A-436B-841D-9851E028DCED"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface _Server
    {
        /// <summary>
        /// An omitted bstrPassword sends an empty string, because of DefaultParameterValue(""). An
        /// omitted Options sends the enum's zero value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010000)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Database Open([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, Optional, DefaultParameterValue(""), MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In, Optional] OrgDbOpenEnum Options);
        /// <summary>
        /// The method takes an existing Database and returns a Database. Options defaults to
        /// ORGDB_NEWSESSION_NORMAL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Database NewDatabaseSession([In, MarshalAs(UnmanagedType.Interface)] Database pDatabase, [In] OrgDbNewSessionEnum Options = OrgDbNewSessionEnum.ORGDB_NEWSESSION_NORMAL);
        [DispId(0x60010002)]
        string Version { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010002)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    /// <summary>
    /// Because of CoClass, `new Server()` creates a ServerClass object, which is the usual entry
    /// point for Open.
    /// </summary>
    [ComImport, Guid("64C256DF-D68A-436B-841D-9851E028DCED"), CoClass(typeof(ServerClass))]
    public interface Server : _Server
    {
    }

    [ComImport, Guid("6AC75E70-9CF4-4826-8622-BEDAEF9B1DCC"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface _VersionIndependentServer
    {
        /// <summary>
        /// Unlike _Server.Open, bstrPassword is required here, and the result is typed object and
        /// marshaled as IDispatch. The caller must cast it or call it late-bound.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010000)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object Open([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In, Optional] OrgDbOpenEnum Options);
        [DispId(0x60010001)]
        string Version { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010001)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    /// <summary>
    /// Because of CoClass, `new VersionIndependentServer()` creates a VersionIndependentServerClass
    /// object.
    /// </summary>
    [ComImport, Guid("6AC75E70-9CF4-4826-8622-BEDAEF9B1DCC"), CoClass(typeof(VersionIndependentServerClass))]
    public interface VersionIndependentServer : _VersionIndependentServer
    {
    }

    public partial interface _Database
    {
        /// <summary>
        /// Each collection property of _Database returns a fresh interface reference from the
        /// server.
        /// </summary>
        [DispId(0x6001001b)]
        Parser Parser { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001b)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6001001c)]
        Users Users { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001c)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6001001f)]
        Tables Tables { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001f)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010020)]
        Properties Properties { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010020)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010021)]
        Relations Relations { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010021)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010022)]
        Tenants Tenants { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010022)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010023)]
        PersistVars PersistVars { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010023)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010010)]
        string FileName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010010)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// ConnectionString and TableType are readable and writable, while OpenOptions and FileName
        /// only report values.
        /// </summary>
        [DispId(0x60010044)]
        string ConnectionString { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010044)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010044)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x60010045)]
        OrgDbTableTypesEnum TableType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010045)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010045)] [param: In] set; }
        [DispId(0x60010046)]
        OrgDbOpenEnum OpenOptions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010046)] get; }
        [DispId(0x6001005b)]
        Licenses Licenses { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001005b)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// C# has no named properties with parameters, so this feature test is declared as a
        /// SpecialName method that takes the feature code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010070), SpecialName]
        bool get_LicenseHasFeature([In, MarshalAs(UnmanagedType.BStr)] string bstrFeatureCode);
    }
}
