/*
 * Declares the embedded COM interop surface a .NET caller uses to drive an external database
 * server: option enums plus interfaces for the database, its tables, users, relations, parser
 * requests and sum results. No logic runs here; each interface member is a runtime-implemented
 * stub, so every call crosses into the COM object behind the interface. Enums are passed as plain
 * integers, so many can be ORed together. Every type carries TypeIdentifier, so the runtime treats
 * it as equivalent to a type with the same identity in another assembly, and instances can pass
 * between assemblies that embed their own copies.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The two values are not distinct bits, so pass exactly one rather than combining them.
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbDocSaveAsEnum")]
    public enum OrgDbDocSaveAsEnum
    {
        ORGDB_DOCSAVEAS_FILE = 0,
        ORGDB_DOCSAVEAS_SHORTCUT = 1
    }

    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbDocTypesEnum")]
    public enum OrgDbDocTypesEnum
    {
        ORGDB_DOC_EMBEDDED = 0,
        ORGDB_DOC_LINKED = 1,
        ORGDB_DOC_PACKED = 2
    }

    /// <summary>
    /// The values are declared out of numeric order but cover 0 through 6 without gaps;
    /// ParserRequest.Evaluate defaults to ORGDB_FIELDEVALMODE_READ (0).
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbFieldEvalModesEnum")]
    public enum OrgDbFieldEvalModesEnum
    {
        ORGDB_FIELDEVALMODE_NOFIELDVARACCESS = 6,
        ORGDB_FIELDEVALMODE_DEFAULTOREMPTY = 4,
        ORGDB_FIELDEVALMODE_DEFAULTORERROR = 5,
        ORGDB_FIELDEVALMODE_DUMMY = 2,
        ORGDB_FIELDEVALMODE_EMPTY = 3,
        ORGDB_FIELDEVALMODE_READ = 0,
        ORGDB_FIELDEVALMODE_WRITE = 1
    }

    /// <summary>
    /// The values for LONG, DOUBLE, DATE, BSTR and BOOL (3, 5, 7, 8, 11) equal the same-named
    /// members of OrgDbValTypesEnum, so casting between the two enums keeps those five; DOCUMENT
    /// (13) has no counterpart there.
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbFieldTypesEnum")]
    public enum OrgDbFieldTypesEnum
    {
        ORGDB_FIELDTYPE_BOOL = 11,
        ORGDB_FIELDTYPE_BSTR = 8,
        ORGDB_FIELDTYPE_DATE = 7,
        ORGDB_FIELDTYPE_DOCUMENT = 13,
        ORGDB_FIELDTYPE_DOUBLE = 5,
        ORGDB_FIELDTYPE_LONG = 3
    }

    /// <summary>
    /// Apart from NORMAL (0), each value is a distinct power of two, so flags combine with bitwise
    /// OR even though the enum lacks FlagsAttribute, for example NOPROGRESS | NOTIMESLICE = 2 | 8 =
    /// 10.
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbGetValuesEnum")]
    public enum OrgDbGetValuesEnum
    {
        ORGDB_GETVALUES_ALLRECORDS = 0x10,
        ORGDB_GETVALUES_BINARYRECORDOIDS = 1,
        ORGDB_GETVALUES_FASTDOC = 4,
        ORGDB_GETVALUES_FLAT = 0x20,
        ORGDB_GETVALUES_FORCEREAD = 0x80,
        /// <summary>
        /// This is 0x40, while the same-named flag in OrgDbNavEnum and OrgDbPersistVarEnum is 0x20,
        /// so never cast one enum's flags into another.
        /// </summary>
        ORGDB_GETVALUES_NOFIXRELATIONS = 0x40,
        ORGDB_GETVALUES_NOMARKFLAG = 0x100,
        ORGDB_GETVALUES_NOPROGRESS = 2,
        ORGDB_GETVALUES_NORMAL = 0,
        ORGDB_GETVALUES_NOTIMESLICE = 8
    }

    /// <summary>
    /// Apart from NORMAL (0), each value is a separate bit from 0x1 to 0x200, so any subset can be
    /// ORed into one argument.
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbNavEnum")]
    public enum OrgDbNavEnum
    {
        ORGDB_NAV_DETAILEOF = 8,
        ORGDB_NAV_FORCEREAD = 2,
        ORGDB_NAV_NOBEFOREEVENTS = 0x200,
        ORGDB_NAV_NOEOF = 1,
        ORGDB_NAV_NOEVENTS = 0x100,
        ORGDB_NAV_NOFIXRELATIONS = 0x20,
        ORGDB_NAV_NORELATIONS = 0x10,
        ORGDB_NAV_NOREPOSITION = 0x40,
        ORGDB_NAV_NORMAL = 0,
        ORGDB_NAV_NOSKIPCACHE = 0x80
    }

    /// <summary>
    /// Options combine by OR; ADMIN_ALL (0x30000) is exactly ADMIN_DATABASE (0x10000) | ADMIN_USERS
    /// (0x20000), so passing ADMIN_ALL already includes both.
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbOpenEnum")]
    public enum OrgDbOpenEnum
    {
        ORGDB_OPEN_ADMIN_ALL = 0x30000,
        ORGDB_OPEN_ADMIN_DATABASE = 0x10000,
        ORGDB_OPEN_ADMIN_USERS = 0x20000,
        ORGDB_OPEN_AUTOCOMPACT = 0x2000,
        ORGDB_OPEN_DELETEJOURNAL = 0x4000,
        ORGDB_OPEN_EXCLUSIVE = 0x10,
        ORGDB_OPEN_NEWSESSION = 0x100,
        ORGDB_OPEN_NORMAL = 0,
        ORGDB_OPEN_READONLY = 0x20
    }

    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbPersistVarEnum")]
    public enum OrgDbPersistVarEnum
    {
        ORGDB_PERSISTVAR_ARRAY = 1,
        ORGDB_PERSISTVAR_DYNAMICARRAY = 2,
        ORGDB_PERSISTVAR_NOFIXRELATIONS = 0x20,
        ORGDB_PERSISTVAR_NORMAL = 0
    }

    /// <summary>
    /// The low bits carry one ORDERBY choice (0 to 7, fitting in three bits), and CURRENCY (0x20)
    /// and NOVARIANCE (0x40) sit above them, so one ORDERBY value can be ORed with those flags, for
    /// example ORDERBY_SUM | NOVARIANCE = 2 | 0x40 = 0x42. ORDERBY values must not be ORed with
    /// each other: MIN | SUM = 3 | 2 = 3, which reads back as MIN.
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbSumEnum")]
    public enum OrgDbSumEnum
    {
        ORGDB_SUM_CURRENCY = 0x20,
        /// <summary>
        /// DOUBLE and NORMAL share the value 0, so an equality check cannot tell them apart and
        /// converting 0 to text may yield either name.
        /// </summary>
        ORGDB_SUM_DOUBLE = 0,
        ORGDB_SUM_NORMAL = 0,
        ORGDB_SUM_NOVARIANCE = 0x40,
        ORGDB_SUM_ORDERBY_AVG = 5,
        ORGDB_SUM_ORDERBY_COUNT = 1,
        ORGDB_SUM_ORDERBY_GROUP = 0,
        ORGDB_SUM_ORDERBY_MAX = 4,
        ORGDB_SUM_ORDERBY_MIN = 3,
        ORGDB_SUM_ORDERBY_STDEV = 7,
        ORGDB_SUM_ORDERBY_SUM = 2,
        ORGDB_SUM_ORDERBY_VAR = 6
    }

    /// <summary>
    /// KS, SQL, TABLE and DOCUMENT are separate bits (1, 2, 4, 8) and ALL is 0.
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbTransactionTypesEnum")]
    public enum OrgDbTransactionTypesEnum
    {
        ORGDB_XTYPE_ALL = 0,
        ORGDB_XTYPE_DOCUMENT = 8,
        ORGDB_XTYPE_KS = 1,
        /// <summary>
        /// This is int.MinValue, the sign bit, so any combination that includes it is a negative
        /// int, for example LOCKNOW | TABLE = -2147483644.
        /// </summary>
        ORGDB_XTYPE_LOCKNOW = -2147483648,
        ORGDB_XTYPE_SQL = 2,
        ORGDB_XTYPE_TABLE = 4
    }

    /// <summary>
    /// ARRAY (0x2000) sits above every scalar value, so ORing it with a scalar such as LONG gives
    /// 0x2003, which matches no single member and must be tested with a mask.
    /// </summary>
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbValTypesEnum")]
    public enum OrgDbValTypesEnum
    {
        ORGDB_VALTYPE_ARRAY = 0x2000,
        ORGDB_VALTYPE_BOOL = 11,
        ORGDB_VALTYPE_BSTR = 8,
        ORGDB_VALTYPE_DATE = 7,
        ORGDB_VALTYPE_DOUBLE = 5,
        ORGDB_VALTYPE_LONG = 3
    }

    /// <summary>
    /// Because the interface has no InterfaceType attribute it is treated as dual, so early-bound
    /// calls use vtable slots in declaration order; reordering members here changes which server
    /// method gets called.
    /// </summary>
    [ComImport, Guid("884CF246-F635-42AD-89AB-17E479974C3F"), TypeIdentifier]
    public interface ParserRequest
    {
        [DispId(0x60020003)]
        string Expression { [return: MarshalAs(UnmanagedType.BStr)][DispId(0x60020003)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(0x60020005)]
        bool OneField { [DispId(0x60020005)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        /// <summary>
        /// Marshaled as a SAFEARRAY whose elements are IDispatch pointers typed as Field, so
        /// elements must be cast to Field before use.
        /// </summary>
        [DispId(0x60020006)]
        Array UsedFields { [DispId(0x60020006)] [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(Field))] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        /// <summary>
        /// The result comes back as a VARIANT unpacked into object, so its runtime type depends on
        /// what the server returns; callers should check the type before casting.
        /// </summary>
        [DispId(0x6002000e)]
        [return: MarshalAs(UnmanagedType.Struct)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object Evaluate([In] OrgDbFieldEvalModesEnum Mode = OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ);
    }

    /// <summary>
    /// DispId 0 together with DefaultMember("Value") makes Value the default member, so late-bound
    /// callers may read or write it without naming it.
    /// </summary>
    [DefaultMember("Value"), ComImport, Guid("8625DEA7-F6EF-45BB-8AAC-29899E80BF39"), TypeIdentifier]
    public interface Property
    {
        [DispId(0)]
        object Value { [DispId(0)] [return: MarshalAs(UnmanagedType.Struct)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [DispId(0)] [param: In, MarshalAs(UnmanagedType.Struct)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
    }

    [ComImport, Guid("ADC6EFAB-0B3E-45BE-8021-CEEA02EDA435"), TypeIdentifier]
    public interface Relation
    {
        [DispId(0x60020003)]
        braraVio.Interop.DbServer.Table MasterTable { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x60020003)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(0x60020005)]
        braraVio.Interop.DbServer.Table DetailTable { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x60020005)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }

    [ComImport, Guid("47A4FA1D-4BBF-4A9B-96DD-840CF19B0AD1"), TypeIdentifier]
    public interface SumResult
    {
        [DispId(0x60020000)]
        object Group { [return: MarshalAs(UnmanagedType.Struct)] [DispId(0x60020000)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }

    /// <summary>
    /// Count, the indexer and IsItem all answer from the server-side collection on each call, so a
    /// count read earlier may no longer hold.
    /// </summary>
    [ComImport, Guid("3AE88830-DB88-4D9C-8210-010CE1405601"), TypeIdentifier]
    public interface Tables : OrgDbCollection
    {
        [DispId(0x60020000)]
        int Count { [DispId(0x60020000)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(0x60040000)]
        braraVio.Interop.DbServer.Database Parent { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x60040000)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        /// <summary>
        /// The key is marshaled as a VARIANT, so any value the server accepts as a key can be
        /// passed; IsItem takes the same key form.
        /// </summary>
        [DispId(0)]
        braraVio.Interop.DbServer.Table this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(0x60040006)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);

        /// <summary>
        /// A .NET bool on a COM interface marshals as VARIANT_BOOL by default, so no MarshalAs is
        /// needed here.
        /// </summary>
        [DispId(0x6004000a)]
        bool ShowRecordsForAllTenants { [DispId(0x6004000a)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [DispId(0x6004000a)] [param: In] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
    }

    [ComImport, Guid("B1326194-10B5-41A3-B6B6-8F153610964F"), TypeIdentifier]
    public interface User
    {
        [DispId(0x60020004)]
        string Name { [return: MarshalAs(UnmanagedType.BStr)][DispId(0x60020004)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [param: In, MarshalAs(UnmanagedType.BStr)][DispId(0x60020004)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
    }

    [ComImport, Guid("AE1DCC8D-CF86-468C-A25F-139556D07FA0"), DefaultMember("Item"), TypeIdentifier]
    public interface Users : OrgDbCollection
    {
        [DispId(0x60040003)]
        braraVio.Interop.DbServer.User CurrentUser { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x60040003)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }

    /// <summary>
    /// Parser, Users, Tables and Licenses each return interface pointers to objects the server
    /// owns; every read makes another COM call.
    /// </summary>
    [ComImport, Guid("C8410554-3416-4E7D-8003-CDBB6EEEFC2F"), TypeIdentifier]
    public interface _Database
    {
        [DispId(0x6002001b)]
        braraVio.Interop.DbServer.Parser Parser { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x6002001b)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(0x6002001c)]
        braraVio.Interop.DbServer.Users Users { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x6002001c)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(0x6002001f)]
        braraVio.Interop.DbServer.Tables Tables { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x6002001f)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(0x60020044)]
        string ConnectionString { [return: MarshalAs(UnmanagedType.BStr)][DispId(0x60020044)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [param: In, MarshalAs(UnmanagedType.BStr)][DispId(0x60020044)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }

        /// <summary>
        /// XType is [Optional] with no default value, so a C# caller that omits it passes 0, which
        /// is ORGDB_XTYPE_ALL; the same applies to Commit and Rollback.
        /// </summary>
        [DispId(0x6002004b)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeginTransaction([In, Optional] OrgDbTransactionTypesEnum XType);
        [DispId(0x6002004c)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Commit([In, Optional] OrgDbTransactionTypesEnum XType);
        [DispId(0x6002004d)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Rollback([In, Optional] OrgDbTransactionTypesEnum XType);
        /// <summary>
        /// Any interface obtained from this database remains a COM reference of its own; a call to
        /// Close does not release those references in the .NET process.
        /// </summary>
        [DispId(0x6002005a)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Close();

        [DispId(0x6002005b)]
        braraVio.Interop.DbServer.Licenses Licenses { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x6002005b)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }
}
