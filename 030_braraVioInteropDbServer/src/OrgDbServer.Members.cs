// Members of the OrgDb server's interfaces that the callers across the repo use and that the
// declarations beside this file lack, each in the form its callers use. The interfaces are
// partial; these members follow the ones declared in the other files.
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    public partial interface _Database
    {
        /// <summary>
        /// Documents, like every member declared here, has no managed body: InternalCall with
        /// MethodCodeType.Runtime makes the runtime forward the call to the COM object. DispId
        /// 0x60010100 is the number that late-bound IDispatch callers use to reach it. Interface
        /// marshaling returns a runtime-callable wrapper around the server's collection.
        /// </summary>
        [DispId(0x60010100)]
        Documents Documents { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010100)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// BinaryObjects and Permissions come back through the same Interface marshaling as
        /// Documents, each under the next DispId in the 0x600101xx range of this interface.
        /// </summary>
        [DispId(0x60010101)]
        BinaryObjects BinaryObjects { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010101)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010102)]
        Permissions Permissions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010102)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// CanRead and CanWrite are get-only here, so a managed caller can read these flags but
        /// cannot assign them through this interface.
        /// </summary>
        [DispId(0x60010103)]
        bool CanRead { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010103)] get; }
        [DispId(0x60010104)]
        bool CanWrite { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010104)] get; }
        /// <summary>
        /// LatestAccessTime travels as a COM DATE, and the interop marshaler converts it to
        /// System.DateTime on return.
        /// </summary>
        [DispId(0x60010105)]
        DateTime LatestAccessTime { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010105)] get; }
        /// <summary>
        /// License, like the other BStr getters, arrives as a BSTR, and the marshaler turns it into
        /// a System.String before the caller sees it.
        /// </summary>
        [DispId(0x60010106)]
        string License { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010106)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// LicenseType is typed as OrgDbLicenseEnum, but a C# enum can hold values it does not
        /// name, so a switch over it needs a default branch for any number the server returns
        /// outside the declared members.
        /// </summary>
        [DispId(0x60010107)]
        OrgDbLicenseEnum LicenseType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010107)] get; }
        /// <summary>
        /// MinPasswordLength declares both accessors under the one DispId, so a late-bound caller
        /// chooses read or write through the IDispatch invoke kind, not through a different number.
        /// </summary>
        [DispId(0x60010108)]
        int MinPasswordLength { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010108)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010108)] set; }
        [DispId(0x60010109)]
        string Oid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010109)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6001010A)]
        string ReplicaId { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010A)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6001010B)]
        string ServerVersion { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010B)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// The Title setter marshals its value in only, as a BSTR, so nothing the server does to
        /// the argument flows back into the caller's string.
        /// </summary>
        [DispId(0x6001010C)]
        string Title { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010C)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010C)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x6001010D)]
        Sessions Sessions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010D)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    public partial interface _Table
    {
        /// <summary>
        /// With no IndexerName attribute this indexer is named Item, and callers write table[true]
        /// or table[false]. The SAFEARRAY result arrives as System.Array, so the caller must check
        /// its element type and rank before casting.
        /// </summary>
        [DispId(0x6001001C)]
        Array this[[In] bool bStrict] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001001C)] get; }
        /// <summary>
        /// PrimaryMaster returns another Table wrapper, while MasterTables and DetailTables below
        /// are plain bools, not collections.
        /// </summary>
        [DispId(0x60010100)]
        Table PrimaryMaster { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010100)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010101)]
        bool MasterTables { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010101)] get; }
        [DispId(0x60010102)]
        bool DetailTables { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010102)] get; }
        /// <summary>
        /// MarkedRecCount and RelatedRecCount are 32-bit ints, and both are read-only from .NET.
        /// </summary>
        [DispId(0x60010103)]
        int MarkedRecCount { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010103)] get; }
        [DispId(0x60010104)]
        int RelatedRecCount { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010104)] get; }
        /// <summary>
        /// ShowMarked and ShowNotMarked can also be set as properties, but only SetShowMarked and
        /// SetShowNotMarked below take the extra OrgDbNavEnum argument.
        /// </summary>
        [DispId(0x60010105)]
        bool ShowMarked { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010105)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010105)] [param: In] set; }
        [DispId(0x60010106)]
        bool ShowNotMarked { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010106)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010106)] [param: In] set; }
        /// <summary>
        /// Nav is a C# optional parameter, so the compiler writes ORGDB_NAV_NORMAL into every call
        /// site that omits it. Changing the default here therefore reaches existing callers only
        /// after they are recompiled.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010107)]
        void SetShowMarked([In] bool bShowMarked, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010108)]
        void SetShowNotMarked([In] bool bShowNotMarked, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        /// <summary>
        /// UnmarkAll and RepairMarkedRecCount carry no arguments and no result. Because PreserveSig
        /// is not set, a failing HRESULT from the server surfaces as a COMException instead of a
        /// status value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010109)]
        void UnmarkAll();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010A)]
        void RepairMarkedRecCount();
        /// <summary>
        /// plMarkedCount is [In, Out] ref, so C# requires the caller to assign it before the call,
        /// and the server receives that value. Whatever the server writes back replaces it in the
        /// caller's variable. For example, after int n = 0; MarkCondition(req, ref n); n holds what
        /// the server left there.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010B)]
        void MarkCondition([In, MarshalAs(UnmanagedType.Interface)] ParserRequest pParserRequest, [In, Out] ref int plMarkedCount);
        [DispId(0x6001010C)]
        int SqlUserMarksCookie { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010C)] get; }
        [DispId(0x6001010D)]
        string SqlName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010D)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6001010E)]
        string StaticTitle { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010E)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Oid and _Oid are separate members with separate DispIds 0x6001010F and 0x60010110. Both
        /// return BSTRs, and nothing in this declaration relates the two strings, so code must not
        /// treat one as a substitute for the other.
        /// </summary>
        [DispId(0x6001010F)]
        string Oid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001010F)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60010110)]
        string _Oid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010110)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60010111)]
        string _RecordOid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010111)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// MultitenancyOptions is an enum value, while Tenants is a PermittedTenants collection
        /// returned as an interface wrapper.
        /// </summary>
        [DispId(0x60010112)]
        OrgDbMultitenancyOptionsEnum MultitenancyOptions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010112)] get; }
        [DispId(0x60010113)]
        PermittedTenants Tenants { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010113)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010114)]
        SumExpressions SumExpressions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010114)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010115)]
        UserMarks UserMarks { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010115)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010116)]
        UserMarkExpressions UserMarkExpressions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010116)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// get_DisplayName is a method marked SpecialName because C# cannot declare a named
        /// property that takes a parameter. The get_ prefix together with SpecialName lets it stand
        /// as the DisplayName getter in the metadata. Options defaults to ORGDB_DISPLAYNAME_NORMAL
        /// at each call site that leaves it out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010117), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_DisplayName([In] OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL);
        // The table's place in the database's Tables collection (034 reads it beside RecordOid).
        [DispId(0x60010118)]
        int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010118)] get; }
        // The current user's mark on the current record (039's serial mail resets it).
        [DispId(0x60010119)]
        bool Marked { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010119)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010119)] [param: In] set; }
        /// <summary>
        /// ToggleMark takes no parameters and returns nothing, so the call itself reports no
        /// resulting state. A caller that needs that state has to read it afterwards through
        /// another member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001011A)]
        void ToggleMark();
        // The table's title, filter, delete condition and record access lists as parser requests,
        // and the permissions that guard it (065's metadata export reads them).
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001011B), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_TitlePrq();
        /// <summary>
        /// Each get_...Prq member is a SpecialName method with no matching C# property, so C# calls
        /// it directly, as in table.get_DeletePermissionPrq(). It returns a ParserRequest through
        /// Interface marshaling.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001011C), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_DeletePermissionPrq();
        /// <summary>
        /// The list requests come in read and write pairs, each pair split into a permission list
        /// and a user list, on consecutive DispIds 0x6001011D through 0x60010120.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001011D), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_ReadPermissionListPrq();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001011E), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_ReadUserListPrq();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001011F), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_WritePermissionListPrq();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010120), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_WriteUserListPrq();
        /// <summary>
        /// The four Permission getters cover read, write, delete and insert on DispIds 0x60010121
        /// through 0x60010124. Unlike Document's ReadPermission and WritePermission, none of them
        /// has a set_ partner here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010121), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_ReadPermission();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010122), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_WritePermission();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010123), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_DeletePermission();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010124), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_InsertPermission();
    }

    public partial interface Index
    {
        /// <summary>
        /// DispIds are numbered per interface, so this 0x60020010 and License.Login's 0x60020010 do
        /// not collide.
        /// </summary>
        [DispId(0x60020010)]
        ParserRequest ParserRequest { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020010)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020011)]
        Properties Properties { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020011)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020012)]
        int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020012)] get; }
        [DispId(0x60020013)]
        string Title { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020013)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020014)]
        string StaticTitle { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020014)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Unique and AutoCount are get-only bools, so changing them is not possible through this
        /// interface.
        /// </summary>
        [DispId(0x60020015)]
        bool Unique { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020015)] get; }
        [DispId(0x60020016)]
        bool AutoCount { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020016)] get; }
        /// <summary>
        /// KeyValType uses the same OrgDbValTypesEnum as _PersistVar.Type, which lets code that
        /// switches on value types share one mapping.
        /// </summary>
        [DispId(0x60020017)]
        OrgDbValTypesEnum KeyValType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020017)] get; }
        [DispId(0x60020018)]
        int StringLength { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020018)] get; }
        [DispId(0x60020019)]
        string SqlExpression { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020019)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// FindDuplicates returns a VARIANT that the runtime unpacks into the CLR type it holds. A
        /// SAFEARRAY becomes System.Array and an empty VARIANT becomes null, so callers test the
        /// runtime type before using it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001A)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object FindDuplicates();
        /// <summary>
        /// CreateIsamTree and Drop have no return value, so a failure reaches the caller only as a
        /// COMException.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001B)]
        void CreateIsamTree();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001C)]
        void Drop();
        // The index's object id (16 bytes as a BSTR, like the other _Oid members) and its title request.
        [DispId(0x6002001D)]
        string _Oid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001D)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// get_TitlePrq follows the same SpecialName method pattern as the _Table request getters
        /// and is called as a method, not a property.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001E), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_TitlePrq();
        // The index's display name (the SQL export engine, 003, names indexes by it in its messages).
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001F), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_DisplayName([In] OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL);
    }

    public partial interface _PersistVar
    {
        /// <summary>
        /// DispId 0 is DISPID_VALUE, the default member, so a late-bound caller that reads or
        /// assigns the object without naming a member reaches Value. Marshaled as a VARIANT, an int
        /// is stored as VT_I4, a string as VT_BSTR and null as VT_EMPTY.
        /// </summary>
        [DispId(0)]
        object Value { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        /// <summary>
        /// Name, _Oid and ItemIndex are get-only, so a variable cannot be renamed or moved through
        /// this interface.
        /// </summary>
        [DispId(0x60010020)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010020)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60010021)]
        string _Oid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010021)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60010022)]
        int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010022)] get; }
        [DispId(0x60010023)]
        OrgDbPersistVarEnum Options { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010023)] get; }
        /// <summary>
        /// Type reports an OrgDbValTypesEnum, and nothing in this declaration ties it to the
        /// VARIANT type that Value actually returns, so code depending on either should check the
        /// one it needs.
        /// </summary>
        [DispId(0x60010024)]
        OrgDbValTypesEnum Type { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010024)] get; }
        /// <summary>
        /// CanWrite is only a getter, and nothing in this declaration blocks assigning Value when
        /// it is false, so callers that care test it before writing.
        /// </summary>
        [DispId(0x60010025)]
        bool CanWrite { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010025)] get; }
        [DispId(0x60010026)]
        bool UsedInIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010026)] get; }
        /// <summary>
        /// This property shares its name with its type Table and returns the table as an interface
        /// wrapper.
        /// </summary>
        [DispId(0x60010027)]
        Table Table { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010027)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010028)]
        Properties Properties { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010028)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    public partial interface _Parser
    {
        /// <summary>
        /// PersistVars and CustomFunctions are collections returned through Interface marshaling on
        /// DispIds 0x60010010 and 0x60010011.
        /// </summary>
        [DispId(0x60010010)]
        PersistVars PersistVars { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010010)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60010011)]
        CustomFunctions CustomFunctions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010011)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    public partial interface License
    {
        /// <summary>
        /// Login takes no arguments, so the server has to draw whatever it needs from state already
        /// held by the License object. A refusal surfaces as a COMException.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020010)]
        void Login();
    }

    public partial interface User
    {
        /// <summary>
        /// This DispId is written in decimal: 1610743835 equals 0x6002001B. Its type,
        /// GrantedPermissions, differs from the Permissions type that _Database.Permissions
        /// returns, so the two are not interchangeable.
        /// </summary>
        [DispId(1610743835)]
        GrantedPermissions Permissions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1610743835)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
