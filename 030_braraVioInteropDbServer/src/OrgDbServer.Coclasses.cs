// The coclasses of the OrgDb server that this part adds: the server itself (CLSID quoted by
// 125 and 090) and the version-independent server.
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The Guid is the CLSID. Because the class is ComImport, `new ServerClass()` asks COM to
    /// create that CLSID rather than running managed construction, and TypeLibTypeFlags.FCanCreate
    /// records that the coclass is creatable. ClassInterfaceType.None means no class interface is
    /// generated, so members are reached through the listed interfaces _Server and Server. Each
    /// extern member's body is supplied by the runtime, which forwards the call to the COM object.
    /// </summary>
    [ComImport, Guid("0AD0BB7F-3E3B-416F-B252-1A916BC5CB52"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class ServerClass : _Server, Server
    {
        /// <summary>
        /// The three strings are passed as BSTRs. Options is marked [Optional] with no default
        /// value, so a C# caller that omits it passes default(OrgDbOpenEnum), the enum's zero
        /// value. For example, Open(file, user, pw) sends (OrgDbOpenEnum)0. The result comes back
        /// as an interface pointer typed as Database.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010000)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern Database Open([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In, Optional] OrgDbOpenEnum Options);
        /// <summary>
        /// pDatabase is passed as an interface pointer. Options defaults to ORGDB_NEWSESSION_NORMAL
        /// when omitted, and the new session is returned as a Database interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010001)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern Database NewDatabaseSession([In, MarshalAs(UnmanagedType.Interface)] Database pDatabase, [In] OrgDbNewSessionEnum Options = OrgDbNewSessionEnum.ORGDB_NEWSESSION_NORMAL);
        /// <summary>
        /// The property has a getter only, returned as a BSTR. Its DispId, 0x60010002, follows the
        /// two methods above in this class's numbering.
        /// </summary>
        [DispId(0x60010002)]
        public virtual extern string Version { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010002)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    /// <summary>
    /// The second coclass has its own CLSID but is created the same way. Its Open returns a plain
    /// object, so callers get a late-bound IDispatch object rather than a typed Database.
    /// </summary>
    [ComImport, Guid("1767726B-3869-4C9C-91FE-B6B53AC2D8D4"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    public class VersionIndependentServerClass : _VersionIndependentServer, VersionIndependentServer
    {
        /// <summary>
        /// The return is marshaled as IDispatch, so members of the opened object are reached by
        /// dispatch or through a cast to an interface that the object supports. DispId 0x60010000
        /// matches ServerClass.Open, which is no clash because dispatch IDs are resolved per
        /// interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010000)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object Open([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In, Optional] OrgDbOpenEnum Options);
        /// <summary>
        /// Here Version has DispId 0x60010001, not ServerClass's 0x60010002, because this class has
        /// no NewDatabaseSession. A dispatch caller must use the ID that belongs to the object it
        /// holds.
        /// </summary>
        [DispId(0x60010001)]
        public virtual extern string Version { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010001)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    public partial class DatabaseClass
    {
        /// <summary>
        /// The DispIds in this block are in ascending hexadecimal order but have gaps, such as
        /// 0x6002001d–0x6002001e. A new member needs the server's own ID, not the next free number.
        /// </summary>
        [DispId(0x6002001b)]
        public virtual extern Parser Parser { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001b)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002001c)]
        public virtual extern Users Users { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001c)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002001f)]
        public virtual extern Tables Tables { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002001f)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020020)]
        public virtual extern Properties Properties { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020020)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020021)]
        public virtual extern Relations Relations { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020021)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020022)]
        public virtual extern Tenants Tenants { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020022)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020023)]
        public virtual extern PersistVars PersistVars { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020023)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020010)]
        public virtual extern string FileName { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020010)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// ConnectionString is read-write. The setter's value is marshaled in as a BSTR.
        /// </summary>
        [DispId(0x60020044)]
        public virtual extern string ConnectionString { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020044)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020044)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// TableType is read-write, and its enum value crosses unchanged in both directions.
        /// OpenOptions below is read-only.
        /// </summary>
        [DispId(0x60020045)]
        public virtual extern OrgDbTableTypesEnum TableType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020045)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020045)] [param: In] set; }
        [DispId(0x60020046)]
        public virtual extern OrgDbOpenEnum OpenOptions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020046)] get; }
        [DispId(0x6002005b)]
        public virtual extern Licenses Licenses { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002005b)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// SpecialName marks this getter-style method. Callers can call get_LicenseHasFeature(code)
        /// directly, and the result comes back as a bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020070), SpecialName]
        public virtual extern bool get_LicenseHasFeature([In, MarshalAs(UnmanagedType.BStr)] string bstrFeatureCode);
        /// <summary>
        /// The indexer getter carries no DispId of its own. C# callers write database[code] to ask
        /// about one feature code.
        /// </summary>
        public virtual extern bool this[[In, MarshalAs(UnmanagedType.BStr)] string bstrFeatureCode] { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }

    public partial class DatabaseClass
    {
        /// <summary>
        /// This second DatabaseClass part continues the numbering at 0x60020100. The IDs are
        /// hexadecimal, so 0x6002010A comes right after 0x60020109.
        /// </summary>
        [DispId(0x60020100)]
        public virtual extern Documents Documents { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020100)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020101)]
        public virtual extern BinaryObjects BinaryObjects { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020101)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020102)]
        public virtual extern Permissions Permissions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020102)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020103)]
        public virtual extern bool CanRead { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020103)] get; }
        [DispId(0x60020104)]
        public virtual extern bool CanWrite { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020104)] get; }
        /// <summary>
        /// LatestAccessTime arrives as a COM DATE value and is marshaled into a System.DateTime.
        /// </summary>
        [DispId(0x60020105)]
        public virtual extern DateTime LatestAccessTime { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020105)] get; }
        [DispId(0x60020106)]
        public virtual extern string License { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020106)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020107)]
        public virtual extern OrgDbLicenseEnum LicenseType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020107)] get; }
        /// <summary>
        /// MinPasswordLength is read-write with no MarshalAs, so the int crosses as a 32-bit
        /// integer.
        /// </summary>
        [DispId(0x60020108)]
        public virtual extern int MinPasswordLength { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020108)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020108)] set; }
        [DispId(0x60020109)]
        public virtual extern string Oid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020109)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6002010A)]
        public virtual extern string ReplicaId { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002010A)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x6002010B)]
        public virtual extern string ServerVersion { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002010B)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Title is read-write. Both directions are marshaled as BSTRs.
        /// </summary>
        [DispId(0x6002010C)]
        public virtual extern string Title { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002010C)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002010C)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(0x6002010D)]
        public virtual extern Sessions Sessions { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002010D)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    public partial class PersistVarClass
    {
        /// <summary>
        /// DispId 0 makes Value the default member for dispatch callers. Marshaling as Struct sends
        /// the object as a VARIANT, so a C# int goes across as a 4-byte integer variant.
        /// </summary>
        [DispId(0)]
        public virtual extern object Value { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        /// <summary>
        /// Name's DispId, 0x60020020, is the same number as DatabaseClass.Properties. These IDs are
        /// scoped to each class's interface, so the two do not conflict.
        /// </summary>
        [DispId(0x60020020)]
        public virtual extern string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020020)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// _Oid and ItemIndex are read-only. Neither has a setter here.
        /// </summary>
        [DispId(0x60020021)]
        public virtual extern string _Oid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020021)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020022)]
        public virtual extern int ItemIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020022)] get; }
        [DispId(0x60020023)]
        public virtual extern OrgDbPersistVarEnum Options { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020023)] get; }
        [DispId(0x60020024)]
        public virtual extern OrgDbValTypesEnum Type { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020024)] get; }
        [DispId(0x60020025)]
        public virtual extern bool CanWrite { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020025)] get; }
        [DispId(0x60020026)]
        public virtual extern bool UsedInIndex { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020026)] get; }
        /// <summary>
        /// Table is returned as a Table interface pointer.
        /// </summary>
        [DispId(0x60020027)]
        public virtual extern Table Table { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020027)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Properties here has DispId 0x60020028, unlike DatabaseClass.Properties at 0x60020020.
        /// Late-bound code must use the ID of the class it holds.
        /// </summary>
        [DispId(0x60020028)]
        public virtual extern Properties Properties { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020028)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
