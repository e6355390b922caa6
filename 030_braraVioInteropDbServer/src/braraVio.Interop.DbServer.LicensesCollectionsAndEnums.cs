/*
 * Declares COM interop views of a database server's license, licensed-user and member-permission
 * collections, plus the integer enums passed to and returned from that server. The three
 * collection interfaces sit on one chain: OrgCollection supplies Count and enumeration,
 * OrgDbCollection adds Refresh, and each leaf adds a typed Parent, a default indexer keyed by a
 * VARIANT, and its own add, remove or lookup calls. No interface member has a managed body; the
 * runtime forwards each call to the COM object behind the interface. Most enums add alias names
 * that share existing values, so code can compare values but cannot tell which alias produced one.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Dual, dispatchable interface over a license's users. ComImport interfaces do not inherit
    /// their bases' vtable slots, so the OrgCollection and OrgDbCollection members are declared
    /// again with new, in the same order as in the bases. That order fixes the slot each call uses.
    /// Reordering these members, removing one, or inserting a member above them sends calls to the
    /// wrong server method.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("5B9C5E38-A8F8-4605-8F91-53739E0AB64D")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface LicensedUsers : OrgDbCollection
    {
        
        /// <summary>
        /// Count keeps dispatch id 0x60020000, the id OrgCollection gives it, so late-bound callers
        /// reach the same property whichever interface they hold.
        /// </summary>
        [DispId(0x60020000)]
        new int Count {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60020000)]
            get;
        }
        
        /// <summary>
        /// Dispatch id -4 is the standard COM id for a new enumerator. The custom marshaler wraps
        /// the returned IEnumVARIANT as an IEnumerator, which lets foreach walk the users.
        /// FRestricted keeps the member out of scripting views.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d5" +
            "0a3a")]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        new System.Collections.IEnumerator GetEnumerator();
        
        /// <summary>
        /// Redeclared from OrgDbCollection with the same dispatch id and the same vtable position.
        /// It takes no arguments and returns nothing. Without PreserveSig, a failing HRESULT from
        /// the server surfaces only as an exception.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030000)]
        new void Refresh();
        
        /// <summary>
        /// Parent returns the owning License as an interface pointer. Each leaf numbers its own
        /// members from 0x60040000 upward, while inherited members keep their 0x6002 and 0x6003
        /// ids.
        /// </summary>
        [DispId(0x60040000)]
        License Parent {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040000)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// The indexer uses dispatch id 0, the COM default-member id, so late-bound code can write
        /// users(key). varItem is marshaled as a VARIANT, so an integer, a string or an object
        /// reference all travel through the same parameter, and the result comes back as a User
        /// interface.
        /// </summary>
        [DispId(0)]
        User this[[In()]
        [MarshalAs(UnmanagedType.Struct)]
        object varItem] {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Read-only: only a getter is declared, so activity is reported as an
        /// OrgDbUserActivityEnum value but cannot be set through this interface.
        /// </summary>
        [DispId(0x60040002)]
        OrgDbUserActivityEnum Activity {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040002)]
            get;
        }
        
        /// <summary>
        /// Add takes the user as a VARIANT and returns nothing. A rejection arrives as an exception
        /// whose HResult can be compared with the cast values of OrgDbErrorEnum.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040003)]
        void Add(
                    [In()]
                    [MarshalAs(UnmanagedType.Struct)]
                    object varUser);
        
        /// <summary>
        /// Remove mirrors Add: the same VARIANT marshaling, no return value, and the next dispatch
        /// id.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040004)]
        void Remove(
                    [In()]
                    [MarshalAs(UnmanagedType.Struct)]
                    object varUser);
        
        /// <summary>
        /// This is the only parameter in the document marked Optional, so callers may leave varUser
        /// out. C# then supplies a missing-argument value instead of null.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040005)]
        bool IsMember(
                        [In()]
                        [Optional()]
                        [MarshalAs(UnmanagedType.Struct)]
                        object varUser);
    }
    
    /// <summary>
    /// Dual interface over the licenses owned by a Database. Besides keyed lookup, it creates a
    /// license from a key string, exposes the database's own license, and answers membership and
    /// position queries. The same rule applies here as in LicensedUsers: the redeclared base
    /// members must stay first and in base order.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("97A73D59-8E41-4999-B610-EC87C3D98D8F")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface Licenses : OrgDbCollection
    {
        
        [DispId(0x60020000)]
        new int Count {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60020000)]
            get;
        }
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d5" +
            "0a3a")]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        new System.Collections.IEnumerator GetEnumerator();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030000)]
        new void Refresh();
        
        /// <summary>
        /// Parent here returns a Database rather than a License. This, together with the item type,
        /// is what separates this collection from LicensedUsers, which redeclares the same base
        /// members.
        /// </summary>
        [DispId(0x60040000)]
        Database Parent {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040000)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Default member with dispatch id 0 again; the key is sent as a VARIANT and the result is
        /// returned as a License interface.
        /// </summary>
        [DispId(0)]
        License this[[In()]
        [MarshalAs(UnmanagedType.Struct)]
        object varItem] {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Create sends the key as a BSTR and returns the License the server builds. A null string
        /// crosses as a null BSTR. Any refusal comes back as an exception rather than a null
        /// result, because the declaration does not preserve the HRESULT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040002)]
        [return: MarshalAs(UnmanagedType.Interface)]
        License Create(
                        [In()]
                        [MarshalAs(UnmanagedType.BStr)]
                        string bstrLicenseKey);
        
        /// <summary>
        /// Read-only and separate from the indexer: it returns a single License interface without
        /// taking a key.
        /// </summary>
        [DispId(0x60040003)]
        License DbLicense {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040003)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Returns a bool for a VARIANT key, so membership can be tested without going through the
        /// indexer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040004)]
        bool IsItem(
                    [In()]
                    [MarshalAs(UnmanagedType.Struct)]
                    object varItem);
        
        /// <summary>
        /// Returns an int position for the same kind of key that IsItem takes. This declaration
        /// does not fix whether positions start at 0 or 1, so check a position against Count before
        /// reusing it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040005)]
        int IndexOfItem(
                        [In()]
                        [MarshalAs(UnmanagedType.Struct)]
                        object varItem);
    }
    
    /// <summary>
    /// Dual interface over permissions nested inside another permission. Parent and the indexer
    /// both return Permission, so a tree of permissions is walked with this one interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("CCF262CB-048C-4894-A821-0275FEFBF33B")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface MemberPermissions : OrgDbCollection
    {
        
        [DispId(0x60020000)]
        new int Count {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60020000)]
            get;
        }
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d5" +
            "0a3a")]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        new System.Collections.IEnumerator GetEnumerator();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030000)]
        new void Refresh();
        
        /// <summary>
        /// The owner is itself a Permission. Following Parent repeatedly climbs the nesting one
        /// level per call.
        /// </summary>
        [DispId(0x60040000)]
        Permission Parent {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040000)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Default member, dispatch id 0; the key is marshaled as a VARIANT and the result is
        /// returned as a Permission.
        /// </summary>
        [DispId(0)]
        Permission this[[In()]
        [MarshalAs(UnmanagedType.Struct)]
        object varItem] {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Add, Remove and IsMember each take the permission as a VARIANT and use dispatch ids
        /// 0x60040002 to 0x60040004. Unlike LicensedUsers.IsMember, the argument here is not
        /// optional.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040002)]
        void Add(
                    [In()]
                    [MarshalAs(UnmanagedType.Struct)]
                    object varPermission);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040003)]
        void Remove(
                    [In()]
                    [MarshalAs(UnmanagedType.Struct)]
                    object varPermission);
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60040004)]
        bool IsMember(
                        [In()]
                        [MarshalAs(UnmanagedType.Struct)]
                        object varPermission);
        
        /// <summary>
        /// Read-only kind of this member-permission set, returned as an OrgDbMemberPermissionsEnum
        /// value.
        /// </summary>
        [DispId(0x60040005)]
        OrgDbMemberPermissionsEnum Type {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60040005)]
            get;
        }
    }
    
    /// <summary>
    /// Root of the collection chain, hidden from type-library browsers by FHidden. Because it
    /// extends IEnumerable, every collection here works in foreach. It carries only Count and the
    /// enumerator, so code written against it can count and walk items but not look them up.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1AE60374-809D-4FE3-970D-CD906E2FF4B4")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface OrgCollection : System.Collections.IEnumerable
    {
        
        /// <summary>
        /// Every derived collection repeats this dispatch id and this first vtable slot.
        /// </summary>
        [DispId(0x60020000)]
        int Count {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60020000)]
            get;
        }
        
        /// <summary>
        /// The new modifier hides IEnumerable.GetEnumerator with a version marshaled from
        /// IEnumVARIANT; foreach on an OrgCollection variable binds to this declaration.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d5" +
            "0a3a")]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        new System.Collections.IEnumerator GetEnumerator();
    }
    
    /// <summary>
    /// Admin rights use separate high bits, 0x10000 for the database and 0x20000 for users, plus
    /// NONE at 0. The enum has no Flags attribute, so ToString prints the member name only for
    /// these four exact values.
    /// </summary>
    public enum OrgDbAdminRightsEnum
    {
        
        ORGDB_ADMINRIGHTS_NONE = 0,
        
        ORGDB_ADMINRIGHTS_DATABASE = 0x10000,
        
        ORGDB_ADMINRIGHTS_USERS = 0x20000,
        
        /// <summary>
        /// ALL is DATABASE | USERS (0x10000 + 0x20000 = 0x30000). A test such as (rights &amp;
        /// ORGDB_ADMINRIGHTS_DATABASE) != 0 therefore holds for both DATABASE and ALL, while an
        /// equality test with DATABASE holds only for DATABASE.
        /// </summary>
        ORGDB_ADMINRIGHTS_ALL = 0x30000,
        // The spellings that callers across the repo use for these values.
        orgDbAdminRightsNo = ORGDB_ADMINRIGHTS_NONE
    }
    
    /// <summary>
    /// Middle layer of the chain. It redeclares Count and the enumerator in OrgCollection's order
    /// and then adds Refresh, which has no new modifier because it first appears here. Every leaf
    /// collection derives from this interface.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("C70C4881-5BFC-4AB7-AEF5-28FF167F800B")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden | System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface OrgDbCollection : OrgCollection
    {
        
        [DispId(0x60020000)]
        new int Count {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0x60020000)]
            get;
        }
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d5" +
            "0a3a")]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        new System.Collections.IEnumerator GetEnumerator();
        
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60030000)]
        void Refresh();
    }
    
    /// <summary>
    /// Create-request modes 0, 1 and 2. Every alias except OrgDbAnyFlds equals NORMAL, so passing
    /// any of them sends 0 to the server. ERRORRETURN has no alias.
    /// </summary>
    public enum OrgDbCreateRequestEnum
    {
        
        ORGDB_CREATEREQUEST_NORMAL = 0,
        
        ORGDB_CREATEREQUEST_NOCHECK = 1,
        
        ORGDB_CREATEREQUEST_ERRORRETURN = 2,
        // The spellings that callers across the repo use for these values.
        InteropCreateRequest = ORGDB_CREATEREQUEST_NORMAL,
        /// <summary>
        /// Because these aliases all hold 0, a switch can use only one of them as a case label; two
        /// labels with the same constant value do not compile.
        /// </summary>
        ORG_DB_REQUEST_EVAL_STRING = ORGDB_CREATEREQUEST_NORMAL,
        OrgDbCreateExecRequest = ORGDB_CREATEREQUEST_NORMAL,
        OrgDbCreateRequestClassical = ORGDB_CREATEREQUEST_NORMAL,
        OrgDbCreateRequestCompile = ORGDB_CREATEREQUEST_NORMAL,
        OrgDbCreateRequestDefault = ORGDB_CREATEREQUEST_NORMAL,
        OrgDbCreateRequestFieldEvaluation = ORGDB_CREATEREQUEST_NORMAL,
        OrgDbCreateRequestQuery = ORGDB_CREATEREQUEST_NORMAL,
        OrgDbCreateRequestSimple = ORGDB_CREATEREQUEST_NORMAL,
        OrgPrqEval = ORGDB_CREATEREQUEST_NORMAL,
        Orgdbcreatereq_Var = ORGDB_CREATEREQUEST_NORMAL,
        dbRequestDefault = ORGDB_CREATEREQUEST_NORMAL,
        oDBcrFIELD = ORGDB_CREATEREQUEST_NORMAL,
        orgDbCrFormula = ORGDB_CREATEREQUEST_NORMAL,
        orgDbCreateDefaultReq = ORGDB_CREATEREQUEST_NORMAL,
        orgDbCreateMinimalReq = ORGDB_CREATEREQUEST_NORMAL,
        orgDbCreateQryStd = ORGDB_CREATEREQUEST_NORMAL,
        orgDbNone = ORGDB_CREATEREQUEST_NORMAL,
        orgDbPrqFromStatement = ORGDB_CREATEREQUEST_NORMAL,
        /// <summary>
        /// This is the only alias that carries NOCHECK (1); every other alias in the enum is 0.
        /// </summary>
        OrgDbAnyFlds = ORGDB_CREATEREQUEST_NOCHECK
    }
    
    /// <summary>
    /// Display-name modes 0 to 2. OrgDbDisplayNameFull maps to UNIQUE (1), orgDbDisplayNameBoth
    /// maps to NAMEANDTITLE (2), and every other alias maps to NORMAL (0).
    /// </summary>
    public enum OrgDbDisplayNameEnum
    {
        
        ORGDB_DISPLAYNAME_NORMAL = 0,
        
        ORGDB_DISPLAYNAME_UNIQUE = 1,
        
        ORGDB_DISPLAYNAME_NAMEANDTITLE = 2,
        // The spellings that callers across the repo use for these values.
        LAST_FIRST = ORGDB_DISPLAYNAME_NORMAL,
        OrgDbDisplayNameFull = ORGDB_DISPLAYNAME_UNIQUE,
        OrgDbDisplayNameWithoutVersion = ORGDB_DISPLAYNAME_NORMAL,
        OrgDbFullName = ORGDB_DISPLAYNAME_NORMAL,
        dbOnlyName = ORGDB_DISPLAYNAME_NORMAL,
        dsplnmEntity = ORGDB_DISPLAYNAME_NORMAL,
        orgDbDisplayName = ORGDB_DISPLAYNAME_NORMAL,
        orgDbDisplayNameBoth = ORGDB_DISPLAYNAME_NAMEANDTITLE,
        orgDbDisplayNameEnum_Short = ORGDB_DISPLAYNAME_NORMAL,
        orgDbDisplayNormal = ORGDB_DISPLAYNAME_NORMAL
    }
    
    /// <summary>
    /// Three verb modes, 0 to 2, with no aliases.
    /// </summary>
    public enum OrgDbDoVerbEnum
    {
        
        ORGDB_DOVERB_NORMAL = 0,
        
        ORGDB_DOVERB_READWRITE = 1,
        
        ORGDB_DOVERB_READONLY = 2,
    }
    
    /// <summary>
    /// Two close modes with no aliases: NORMAL (0) and REVERT (1).
    /// </summary>
    public enum OrgDbDocCloseEnum
    {
        
        ORGDB_DOCCLOSE_NORMAL = 0,
        
        ORGDB_DOCCLOSE_REVERT = 1,
    }
    
    /// <summary>
    /// All four aliases equal FILE (0); SHORTCUT (1) has no alias.
    /// </summary>
    public enum OrgDbDocSaveAsEnum
    {
        
        ORGDB_DOCSAVEAS_FILE = 0,
        
        ORGDB_DOCSAVEAS_SHORTCUT = 1,
        // The spellings that callers across the repo use for these values.
        dbDSAPacked = ORGDB_DOCSAVEAS_FILE,
        orgDbDocSaveAsNormal = ORGDB_DOCSAVEAS_FILE,
        orgDbDocSaveAsVersion = ORGDB_DOCSAVEAS_FILE,
        orgSaveAsTemp = ORGDB_DOCSAVEAS_FILE
    }
    
    /// <summary>
    /// Document kinds 0 to 3, each with several alias names. When a value has several names,
    /// Enum.ToString and Enum.GetName may return any of them, so text written by one part of the
    /// program and parsed back should use the ORGDB_ spellings explicitly.
    /// </summary>
    public enum OrgDbDocTypesEnum
    {
        
        ORGDB_DOC_EMBEDDED = 0,
        
        ORGDB_DOC_LINKED = 1,
        
        ORGDB_DOC_PACKED = 2,
        
        ORGDB_DOC_NATIVE = 3,
        // The spellings that callers across the repo use for these values.
        DocTypeLink = ORGDB_DOC_LINKED,
        OrgDbDocTypeDatabase = ORGDB_DOC_PACKED,
        OrgDbDocTypeEmbedded = ORGDB_DOC_EMBEDDED,
        OrgDbDocTypeLink = ORGDB_DOC_LINKED,
        OrgDbDocTypeLinked = ORGDB_DOC_LINKED,
        OrgDbDocTypeOle = ORGDB_DOC_EMBEDDED,
        OrgDbDocTypeOleObject = ORGDB_DOC_EMBEDDED,
        OrgDbDocTypePacked = ORGDB_DOC_PACKED,
        OrgDbDocTypesLink = ORGDB_DOC_LINKED,
        OrgDbDocTypesOle = ORGDB_DOC_EMBEDDED,
        OrgDbDocTypesStorage = ORGDB_DOC_PACKED,
        orgDbDocTypeExtern = ORGDB_DOC_LINKED,
        /// <summary>
        /// orgDbDocTypeFFT and orgDbDocTypeRTF are the only aliases of NATIVE (3).
        /// </summary>
        orgDbDocTypeFFT = ORGDB_DOC_NATIVE,
        orgDbDocTypeRTF = ORGDB_DOC_NATIVE,
        orgDbDocTypeURL = ORGDB_DOC_LINKED,
        orgDbOLEEmbedded = ORGDB_DOC_EMBEDDED,
        orgDbOLEPackage = ORGDB_DOC_PACKED,
        orgLinkedDoc = ORGDB_DOC_LINKED
    }
    
    /// <summary>
    /// HRESULT-shaped codes. Negative members have the top bit set, which COM treats as failure,
    /// and positive ORGDB_S_ members are success codes. Example: ORGDB_E_BASE is -2147217408, that
    /// is 0x80041000, and ORGDB_E_INVALIDKEYSTORAGEVERSION is BASE + 1, that is 0x80041001. The
    /// success codes use the same low part without the top bit: ORGDB_S_CHANGED is 266241, that is
    /// 0x00041001.
    /// </summary>
    public enum OrgDbErrorEnum
    {
        
        /// <summary>
        /// Hidden lower bound of the failure range. Together with ORGDB_E_LAST (BASE + 238), a test
        /// BASE &lt;= code &amp;&amp; code &lt;= LAST also accepts numbers that have no member,
        /// such as BASE + 3.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        ORGDB_E_BASE = -2147217408,
        
        ORGDB_E_INVALIDKEYSTORAGEVERSION = -2147217407,
        
        ORGDB_E_NOTENOUGHDISKSPACE = -2147217406,
        
        ORGDB_E_CANTCREATESQLEXPORTOBJECT = -2147217404,
        
        ORGDB_E_CANTCREATECONVERTOBJECT = -2147217403,
        
        ORGDB_E_LOCALENOTINSTALLED = -2147217402,
        
        ORGDB_E_CANTCREATEADOOBJECT = -2147217401,
        
        ORGDB_E_CANTCREATETIMER = -2147217400,
        
        ORGDB_E_BADOBJECT = -2147217397,
        
        ORGDB_E_SHUTDOWN = -2147217393,
        
        ORGDB_E_FILENOTFOUND = -2147217392,
        
        ORGDB_E_FILENAME = -2147217391,
        
        ORGDB_E_CANTOPENCONNECTION = -2147217390,
        
        ORGDB_E_CANTOPENDATABASEFILE = -2147217389,
        
        ORGDB_E_CANTCREATEDATABASEFILE = -2147217388,
        
        ORGDB_E_CANTOPENSESSIONFILE = -2147217387,
        
        ORGDB_E_CANTCREATETEMPFILE = -2147217386,
        
        ORGDB_E_CANTCREATEFILE = -2147217385,
        
        ORGDB_E_CANTCOPYFILE = -2147217384,
        
        ORGDB_E_CANTDELETEFILE = -2147217383,
        
        ORGDB_E_CANTMOVEFILE = -2147217382,
        
        ORGDB_E_INVALIDOPENMODE = -2147217381,
        
        ORGDB_E_ANALYSE = -2147217380,
        
        ORGDB_E_NOTCONNECTED = -2147217379,
        
        ORGDB_E_ALREADYCONNECTED = -2147217378,
        
        ORGDB_E_SESSION = -2147217377,
        
        ORGDB_E_CANTREADFROMFILE = -2147217376,
        
        ORGDB_E_CANTWRITETOFILE = -2147217375,
        
        ORGDB_E_FLUSHFILEBUFFERS = -2147217374,
        
        ORGDB_E_SESSIONLOCK = -2147217373,
        
        ORGDB_E_READLOCK = -2147217372,
        
        ORGDB_E_WRITELOCK = -2147217371,
        
        ORGDB_E_SHUTDOWNLOCK = -2147217370,
        
        ORGDB_E_TRANSACTING = -2147217369,
        
        ORGDB_E_KEYNOTFOUND = -2147217368,
        
        ORGDB_E_DUPKEY = -2147217367,
        
        ORGDB_E_INVALIDLICENSE = -2147217365,
        
        ORGDB_E_INVALIDLICENSEVERSION = -2147217364,
        
        ORGDB_E_CANTCHANGELICENSETYPE = -2147217363,
        
        ORGDB_E_NOMORESESSIONS = -2147217362,
        
        ORGDB_E_TESTLICENSE = -2147217361,
        
        ORGDB_E_INVALIDUSERNAME = -2147217360,
        
        ORGDB_E_INVALIDPASSWORD = -2147217359,
        
        ORGDB_E_WRONGPASSWORD = -2147217358,
        
        ORGDB_E_INACTIVEUSER = -2147217357,
        
        ORGDB_E_ADMINRIGHTSREQUIRED = -2147217356,
        
        ORGDB_E_TOOMANYUSERS = -2147217355,
        
        ORGDB_E_PASSIVEADMINUSER = -2147217354,
        
        ORGDB_E_USERLOGGEDON = -2147217353,
        
        ORGDB_E_LICENSEEXPIRED = -2147217352,
        
        ORGDB_E_LICENSEFEATUREMISSING = -2147217351,
        
        ORGDB_E_CANTDELETEOBJECT = -2147217350,
        
        ORGDB_E_MUSTNOTTRANSACT = -2147217349,
        
        ORGDB_E_INACTIVEUSERINOTHERSESSION = -2147217348,
        
        ORGDB_E_TOOMANYCONCURRENTUSERS = -2147217347,
        
        ORGDB_E_NOCONCURRENTUSERS = -2147217346,
        
        ORGDB_E_CANTCHANGEADMINRIGHTSFORACTIVEUSER = -2147217345,
        
        ORGDB_E_OBJECTNOTFOUND = -2147217344,
        
        ORGDB_E_WRONGSERIALNUMBER = -2147217343,
        
        ORGDB_E_ADDONLICENSEMISSING = -2147217342,
        
        ORGDB_E_TOOMANYPERMANENTUSERS = -2147217341,
        
        ORGDB_E_TOOMANYTABLES = -2147217340,
        
        ORGDB_E_NOINSERTPERMISSION = -2147217339,
        
        ORGDB_E_USEDININDEX = -2147217338,
        
        ORGDB_E_NODELETEPERMISSION = -2147217337,
        
        ORGDB_E_NOADMINRIGHTS = -2147217336,
        
        ORGDB_E_NOREADPERMISSION = -2147217335,
        
        ORGDB_E_NOWRITEPERMISSION = -2147217334,
        
        ORGDB_E_PRIVATEUSERPROP = -2147217333,
        
        ORGDB_E_READONLY = -2147217332,
        
        ORGDB_E_CLIENTABORT = -2147217331,
        
        ORGDB_E_DUPNAME = -2147217330,
        
        ORGDB_E_DUPREF = -2147217329,
        
        ORGDB_E_INVALIDNAME = -2147217328,
        
        ORGDB_E_INVALIDFIELDTYPE = -2147217327,
        
        ORGDB_E_INVALIDVARTYPE = -2147217326,
        
        ORGDB_E_DUPVARNAME = -2147217325,
        
        ORGDB_E_SYNTAXERROR = -2147217324,
        
        ORGDB_E_TYPEMISMATCH = -2147217323,
        
        ORGDB_E_ILLEGALTYPE = -2147217322,
        
        ORGDB_E_NODOCUMENTVALUE = -2147217321,
        
        ORGDB_E_NOLONGVALUE = -2147217320,
        
        ORGDB_E_NODOUBLEVALUE = -2147217319,
        
        ORGDB_E_NODATEVALUE = -2147217318,
        
        ORGDB_E_NOSTRINGVALUE = -2147217317,
        
        ORGDB_E_NOBOOLVALUE = -2147217316,
        
        ORGDB_E_NOSUBSCRIPT = -2147217315,
        
        ORGDB_E_SUBSCRIPTONNONARRAY = -2147217314,
        
        ORGDB_E_NOSQLEQUIVALENT = -2147217313,
        
        ORGDB_E_PROPERTYNOTFOUND = -2147217312,
        
        ORGDB_E_USERNOTFOUND = -2147217311,
        
        ORGDB_E_TABLENOTFOUND = -2147217310,
        
        ORGDB_E_FIELDNOTFOUND = -2147217309,
        
        ORGDB_E_VARNOTFOUND = -2147217308,
        
        ORGDB_E_FUNCTIONNOTFOUND = -2147217307,
        
        ORGDB_E_EVALARGUMENTINVALID = -2147217306,
        
        ORGDB_E_NOCUSTOMFUNCTION = -2147217304,
        
        ORGDB_E_NORETURNVALUE = -2147217303,
        
        ORGDB_E_VALSTACKOVERFLOW = -2147217302,
        
        ORGDB_E_DEFAULTFROMSAMETABLE = -2147217301,
        
        ORGDB_E_EXPRFROMOTHERTABLE = -2147217300,
        
        ORGDB_E_INVALIDEXPRFORINDEX = -2147217299,
        
        ORGDB_E_DOCFIELD = -2147217296,
        
        ORGDB_E_DOCFIELDVALUE = -2147217295,
        
        ORGDB_E_NOFIELDINPUT = -2147217292,
        
        ORGDB_E_NOFIELDUPDATE = -2147217291,
        
        ORGDB_E_ILLEGALFIELDVALUE = -2147217290,
        
        /// <summary>
        /// ORGDB_E_EOF (BASE + 128) and ORGDB_S_EOF (0x41010) are different numbers with opposite
        /// severity, so a comparison against one never matches the other.
        /// </summary>
        ORGDB_E_EOF = -2147217280,
        
        ORGDB_E_RECORDDELETED = -2147217278,
        
        ORGDB_E_RECORDCHANGED = -2147217277,
        
        ORGDB_E_DOCUMENTLOCKED = -2147217276,
        
        ORGDB_E_DOCUMENTHEADERCHANGED = -2147217275,
        
        ORGDB_E_DOCUMENTDELETED = -2147217274,
        
        ORGDB_E_UNIQUEINDEX = -2147217258,
        
        ORGDB_E_AUTOCOUNTINDEX = -2147217257,
        
        ORGDB_E_NOACTIVEINDEX = -2147217256,
        
        ORGDB_E_AUTOCOUNTFULL = -2147217255,
        
        ORGDB_E_MASTERINDEXNOTUNIQUE = -2147217253,
        
        ORGDB_E_CIRCULARREFERENCE = -2147217252,
        
        ORGDB_E_RELATEDDYNAMICARRAY = -2147217251,
        
        ORGDB_E_CIRCULARMEMBERPERMISSIONS = -2147217250,
        
        ORGDB_E_NOOLECLASS = -2147217248,
        
        ORGDB_E_DOCTYPENOTEMBEDDABLE = -2147217247,
        
        ORGDB_E_OPENDOCFROMSHELL = -2147217246,
        
        ORGDB_E_DOCFILENOTFOUND = -2147217245,
        
        ORGDB_E_CANTWRITEDOC = -2147217244,
        
        ORGDB_E_BINARYOBJECTLOCKED = -2147217232,
        
        ORGDB_E_NOBINARYDATA = -2147217231,
        
        ORGDB_E_BINARYDATANOTLOCKED = -2147217230,
        
        ORGDB_E_OLDSERVERVERSION = -2147217229,
        
        ORGDB_E_NEWSERVERVERSION = -2147217228,
        
        ORGDB_E_NEEDCOMPACT = -2147217227,
        
        ORGDB_E_INVALIDFILEFORMAT = -2147217226,
        
        ORGDB_E_OLDFILEFORMAT = -2147217225,
        
        ORGDB_E_FEATUREDISABLED = -2147217224,
        
        ORGDB_E_NOADMINLICENSE = -2147217223,
        
        ORGDB_E_ADOWRONGASSUMPTION = -2147217216,
        
        ORGDB_E_WRONGFIELDREDIRECTION = -2147217215,
        
        ORGDB_E_WRONGTABLETYPE = -2147217214,
        
        ORGDB_E_CANTINSERTINTOVIEW = -2147217200,
        
        ORGDB_E_NODOCREADPERMISSION = -2147217199,
        
        ORGDB_E_NODOCWRITEPERMISSION = -2147217198,
        
        ORGDB_E_NORECORDREADPERMISSION = -2147217197,
        
        ORGDB_E_NORECORDWRITEPERMISSION = -2147217196,
        
        ORGDB_E_NORECORDDELETEPERMISSION = -2147217195,
        
        ORGDB_E_DEVELOPMENTUSER = -2147217194,
        
        ORGDB_E_DBLICENSE = -2147217193,
        
        ORGDB_E_CURRENTUSER = -2147217192,
        
        ORGDB_E_LASTADMINUSER = -2147217191,
        
        ORGDB_E_FEATURECODE = -2147217190,
        
        ORGDB_E_WINLOGON = -2147217189,
        
        ORGDB_E_DUPSID = -2147217188,
        
        ORGDB_E_NOMORETENANTS = -2147217187,
        
        ORGDB_E_NEEDTENANT = -2147217186,
        
        ORGDB_E_CANTCHANGETENANTS = -2147217185,
        
        ORGDB_E_LASTTENANT = -2147217184,
        
        ORGDB_E_ONLYSINGLEUSER = -2147217183,
        
        ORGDB_E_RECONNECTKS = -2147217182,
        
        ORGDB_E_RECONNECTSQL = -2147217181,
        
        ORGDB_E_DOCSTORAGE = -2147217172,
        
        ORGDB_E_DOCFILEINUSE = -2147217171,
        
        /// <summary>
        /// Hidden upper bound, -2147217170, which is ORGDB_E_BASE + 238. The named failure codes
        /// above it lie between the two bounds.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        ORGDB_E_LAST = -2147217170,
        
        /// <summary>
        /// Success codes. The interfaces in this document do not set PreserveSig, and under those
        /// declarations a success HRESULT raises no exception and its value is not passed back to
        /// the caller.
        /// </summary>
        ORGDB_S_CHANGED = 266241,
        
        ORGDB_S_UNCHANGED = 266242,
        
        ORGDB_S_PARTIALSUCCESS = 266244,
        
        ORGDB_S_READING = 266246,
        
        ORGDB_S_TRANSACTING = 266247,
        
        ORGDB_S_EOF = 266256,
        
        ORGDB_S_RECORDNOTFOUND = 266258,
        
        ORGDB_S_NOP = 266272,
        
        ORGDB_S_SOURCECODEERROR = 266288,
        
        ORGDB_S_TESTLICENSE = 266304,
        
        ORGDB_S_COMPACTERROR = 266320,
        // The spellings that callers across the repo use for these values.
        ORGDBERR_FILEOPEN = ORGDB_E_CANTOPENDATABASEFILE
    }
    
    /// <summary>
    /// Field evaluation modes 0 to 6. Most aliases map to READ (0); DummyData maps to DUMMY (2),
    /// NoField maps to NOFIELDVARACCESS (6), and orgDbFieldEvalModeWrite maps to WRITE (1). EMPTY,
    /// DEFAULTOREMPTY and DEFAULTORERROR have no alias.
    /// </summary>
    public enum OrgDbFieldEvalModesEnum
    {
        
        ORGDB_FIELDEVALMODE_READ = 0,
        
        ORGDB_FIELDEVALMODE_WRITE = 1,
        
        ORGDB_FIELDEVALMODE_DUMMY = 2,
        
        ORGDB_FIELDEVALMODE_EMPTY = 3,
        
        ORGDB_FIELDEVALMODE_DEFAULTOREMPTY = 4,
        
        ORGDB_FIELDEVALMODE_DEFAULTORERROR = 5,
        
        ORGDB_FIELDEVALMODE_NOFIELDVARACCESS = 6,
        // The spellings that callers across the repo use for these values.
        OrgDbEvalModeInternal = ORGDB_FIELDEVALMODE_READ,
        OrgDbEvalModeSQLStatement = ORGDB_FIELDEVALMODE_READ,
        OrgDbFieldEvalCurrentData = ORGDB_FIELDEVALMODE_READ,
        OrgDbFieldEvalDefault = ORGDB_FIELDEVALMODE_READ,
        OrgDbFieldEvalFormatted = ORGDB_FIELDEVALMODE_READ,
        OrgDbFieldEvalModeDisplayFormat = ORGDB_FIELDEVALMODE_READ,
        OrgDbFieldEvalModeLastUpdated = ORGDB_FIELDEVALMODE_READ,
        OrgDbFieldEvalRefreshStaleData = ORGDB_FIELDEVALMODE_READ,
        Orgdbfieldevalmodes_Requesting = ORGDB_FIELDEVALMODE_READ,
        dbEvalDefault = ORGDB_FIELDEVALMODE_READ,
        oev_Preferred = ORGDB_FIELDEVALMODE_READ,
        orgDbEvalNormal = ORGDB_FIELDEVALMODE_READ,
        orgDbFetchValue = ORGDB_FIELDEVALMODE_READ,
        orgDbFieldEvalModeRead = ORGDB_FIELDEVALMODE_READ,
        orgDbFieldEvalModeUseAngela = ORGDB_FIELDEVALMODE_READ,
        orgFieldEvalNone = ORGDB_FIELDEVALMODE_READ,
        DummyData = ORGDB_FIELDEVALMODE_DUMMY,
        NoField = ORGDB_FIELDEVALMODE_NOFIELDVARACCESS,
        orgDbFieldEvalModeWrite = ORGDB_FIELDEVALMODE_WRITE
    }
    
    /// <summary>
    /// Field type codes are not contiguous (3, 5, 7, 8, 11, 13, then 14 and 15), so casting an
    /// arbitrary int or looping from the lowest to the highest value can produce values with no
    /// member; Enum.IsDefined tells them apart. No member has the value 0, so
    /// default(OrgDbFieldTypesEnum) matches none of the names.
    /// </summary>
    public enum OrgDbFieldTypesEnum
    {
        
        ORGDB_FIELDTYPE_LONG = 3,
        
        ORGDB_FIELDTYPE_DOUBLE = 5,
        
        ORGDB_FIELDTYPE_DATE = 7,
        
        ORGDB_FIELDTYPE_BSTR = 8,
        
        ORGDB_FIELDTYPE_BOOL = 11,
        
        ORGDB_FIELDTYPE_DOCUMENT = 13,
        // Values that no existing member has; callers use them.
        ORGDB_FIELDTYPE_INVALID = 14,
        /// <summary>
        /// OID (15) follows INVALID (14). A switch that handles only the six original types sends
        /// both of these values to its default branch.
        /// </summary>
        ORGDB_FIELDTYPE_OID = 15,
        // The spellings that callers across the repo use for these values.
        CXSTRING = ORGDB_FIELDTYPE_BSTR,
        /// <summary>
        /// Every text-like alias from here through orgDbTpString equals BSTR (8), so once stored, a
        /// value cannot show which of these spellings was used.
        /// </summary>
        Memo = ORGDB_FIELDTYPE_BSTR,
        ORGDB_FIELDTYPE_TEXT = ORGDB_FIELDTYPE_BSTR,
        OrgDbFieldTypeText = ORGDB_FIELDTYPE_BSTR,
        OrgString = ORGDB_FIELDTYPE_BSTR,
        Text = ORGDB_FIELDTYPE_BSTR,
        Xs = ORGDB_FIELDTYPE_BSTR,
        dbFieldChar = ORGDB_FIELDTYPE_BSTR,
        dbdynamic = ORGDB_FIELDTYPE_BSTR,
        dbfilename = ORGDB_FIELDTYPE_BSTR,
        dbmime = ORGDB_FIELDTYPE_BSTR,
        dbnote = ORGDB_FIELDTYPE_BSTR,
        dbobjectpath = ORGDB_FIELDTYPE_BSTR,
        dbvarchar = ORGDB_FIELDTYPE_BSTR,
        orgDTString = ORGDB_FIELDTYPE_BSTR,
        orgDbFieldTypeString = ORGDB_FIELDTYPE_BSTR,
        orgDbFldString = ORGDB_FIELDTYPE_BSTR,
        orgDbTpString = ORGDB_FIELDTYPE_BSTR,
        /// <summary>
        /// Byte, Int and Word all equal LONG (3), so code that needs a narrower integer range
        /// cannot learn that from the enum value.
        /// </summary>
        Byte = ORGDB_FIELDTYPE_LONG,
        Int = ORGDB_FIELDTYPE_LONG,
        Word = ORGDB_FIELDTYPE_LONG,
        ORGDBTYPE_LONG = ORGDB_FIELDTYPE_LONG,
        OrgDbFieldTypeInteger = ORGDB_FIELDTYPE_LONG,
        dbFieldLong = ORGDB_FIELDTYPE_LONG,
        Real = ORGDB_FIELDTYPE_DOUBLE,
        OrgDbFieldTypeDouble = ORGDB_FIELDTYPE_DOUBLE,
        dbFieldFloat = ORGDB_FIELDTYPE_DOUBLE,
        Datum = ORGDB_FIELDTYPE_DATE,
        DbImale = ORGDB_FIELDTYPE_DATE,
        OrgDbFieldTypeDate = ORGDB_FIELDTYPE_DATE,
        dbFieldDate = ORGDB_FIELDTYPE_DATE,
        dbdate = ORGDB_FIELDTYPE_DATE,
        dbdatetime = ORGDB_FIELDTYPE_DATE,
        dbfDateTime = ORGDB_FIELDTYPE_DATE,
        dbreminder = ORGDB_FIELDTYPE_DATE,
        dbtime = ORGDB_FIELDTYPE_DATE,
        oDBftDATE = ORGDB_FIELDTYPE_DATE,
        orgFieldDate = ORGDB_FIELDTYPE_DATE,
        Bool = ORGDB_FIELDTYPE_BOOL,
        OrgDbFieldTypeBool = ORGDB_FIELDTYPE_BOOL,
        OrgDbFieldTypeBoolean = ORGDB_FIELDTYPE_BOOL,
        dbFieldBoolean = ORGDB_FIELDTYPE_BOOL,
        dbbool = ORGDB_FIELDTYPE_BOOL,
        oDBftYESNO = ORGDB_FIELDTYPE_BOOL,
        DocumentFieldType = ORGDB_FIELDTYPE_DOCUMENT,
        OrgDbFieldTypeBinary = ORGDB_FIELDTYPE_DOCUMENT,
        OrgDbFieldTypeDocument = ORGDB_FIELDTYPE_DOCUMENT,
        OrgDbFieldTypesEnum_Document = ORGDB_FIELDTYPE_DOCUMENT,
        dbFieldDocument = ORGDB_FIELDTYPE_DOCUMENT,
        dbimageinfo = ORGDB_FIELDTYPE_DOCUMENT,
        oDBftDOCUMENT = ORGDB_FIELDTYPE_DOCUMENT,
        odbDocument = ORGDB_FIELDTYPE_DOCUMENT,
        orgDbFieldTypeOleObject = ORGDB_FIELDTYPE_DOCUMENT,
        /// <summary>
        /// OrgDbFieldTypeNone maps to INVALID (14), not to 0.
        /// </summary>
        OrgDbFieldTypeNone = ORGDB_FIELDTYPE_INVALID,
        OrgDbFieldTypeOid = ORGDB_FIELDTYPE_OID
    }
    
    /// <summary>
    /// Option bits combined with |: 1, 2, 4 and so on up to 0x100, with NORMAL at 0. Example:
    /// NOPROGRESS | FASTDOC is 2 | 4 = 6, which has no member, and because there is no Flags
    /// attribute ToString prints "6". Aliases equal to 0 add nothing when combined, and HasFlag
    /// with any of them returns true for every value.
    /// </summary>
    public enum OrgDbGetValuesEnum
    {
        
        ORGDB_GETVALUES_NORMAL = 0,
        
        /// <summary>
        /// BINARYRECORDOIDS (1) and FLAT (0x20) are hidden from type-library browsers but remain
        /// ordinary bits that can be combined.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        ORGDB_GETVALUES_BINARYRECORDOIDS = 1,
        
        ORGDB_GETVALUES_NOPROGRESS = 2,
        
        ORGDB_GETVALUES_FASTDOC = 4,
        
        ORGDB_GETVALUES_NOTIMESLICE = 8,
        
        ORGDB_GETVALUES_ALLRECORDS = 0x10,
        
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        ORGDB_GETVALUES_FLAT = 0x20,
        
        ORGDB_GETVALUES_NOFIXRELATIONS = 0x40,
        
        ORGDB_GETVALUES_FORCEREAD = 0x80,
        
        ORGDB_GETVALUES_NOMARKFLAG = 0x100,
        // The spellings that callers across the repo use for these values.
        DB_GETVALUES_ISO_8601 = ORGDB_GETVALUES_NORMAL,
        DB_GETVALUES_MEMOSASSTRING = ORGDB_GETVALUES_NORMAL,
        DB_GETVALUES_TRIMMED = ORGDB_GETVALUES_NORMAL,
        ORGDB_GETVALUES_ENCODE_OUTPUT = ORGDB_GETVALUES_NORMAL,
        OrgDbGetValueReadOnly = ORGDB_GETVALUES_NORMAL,
        OrgDbGetValues_MultiDim = ORGDB_GETVALUES_NORMAL,
        OrgDbGetValues_Offsets = ORGDB_GETVALUES_NORMAL,
        OrgdGetVal_optSortIndex = ORGDB_GETVALUES_NORMAL,
        OrgdGetVal_optUseAdditionalParams = ORGDB_GETVALUES_NORMAL,
        Orgdbgetvalues_Text = ORGDB_GETVALUES_NORMAL,
        dbGetRows = ORGDB_GETVALUES_NORMAL,
        orgDbGetDefault = ORGDB_GETVALUES_NORMAL,
        orgDbGetForword = ORGDB_GETVALUES_NORMAL,
        orgDbGetJoin = ORGDB_GETVALUES_NORMAL,
        orgDbGetPriorityIndex = ORGDB_GETVALUES_NORMAL,
        orgDbGetValuesIntoVar = ORGDB_GETVALUES_NORMAL,
        orgDbGetValuesQueryBlockSize = ORGDB_GETVALUES_NORMAL,
        orgDbGvFieldOids = ORGDB_GETVALUES_NORMAL,
        orgGetLowTo = ORGDB_GETVALUES_NORMAL,
        orgGetMandatoryIfAny = ORGDB_GETVALUES_NORMAL,
        orgGetUseCurrentIndex = ORGDB_GETVALUES_NORMAL,
        /// <summary>
        /// Four aliases carry bit 1, the value of BINARYRECORDOIDS, so combining any of them with
        /// others sets that bit.
        /// </summary>
        ORGDB_GETVALUES_RECORD_OID = ORGDB_GETVALUES_BINARYRECORDOIDS,
        OrgDbGetValueWithKey = ORGDB_GETVALUES_BINARYRECORDOIDS,
        OrgdGetVal_optReturnOid = ORGDB_GETVALUES_BINARYRECORDOIDS,
        orgDbGetValuesIncludeOID = ORGDB_GETVALUES_BINARYRECORDOIDS,
        OrgDbGetValueAll = ORGDB_GETVALUES_ALLRECORDS,
        orgGetAll = ORGDB_GETVALUES_ALLRECORDS
    }
    
    /// <summary>
    /// License kinds 0, 1, 2, 3, 4 and 8. Most aliases map to PERMANENT (0); orgDbLicenseDemo maps
    /// to TEST (1), and OrgDbLicenseFerien and orgDbLicenseLimitedELicense map to TEMPORARY (2).
    /// </summary>
    public enum OrgDbLicenseEnum
    {
        
        ORGDB_LICENSE_PERMANENT = 0,
        
        ORGDB_LICENSE_TEST = 1,
        
        ORGDB_LICENSE_TEMPORARY = 2,
        
        /// <summary>
        /// Numerically, TEMPORARYTEST (3) equals TEST | TEMPORARY, and ADDON (4) and DBFEATURE (8)
        /// are single bits. The enum has no Flags attribute, so the declaration itself does not say
        /// that these values are meant to be combined.
        /// </summary>
        ORGDB_LICENSE_TEMPORARYTEST = 3,
        
        ORGDB_LICENSE_ADDON = 4,
        
        ORGDB_LICENSE_DBFEATURE = 8,
        // The spellings that callers across the repo use for these values.
        OrgDbLicencePersonal = ORGDB_LICENSE_PERMANENT,
        orgDbLicenseDemo = ORGDB_LICENSE_TEST,
        OrgDbLicenseFerien = ORGDB_LICENSE_TEMPORARY,
        OrgDbLicenseProfessional = ORGDB_LICENSE_PERMANENT,
        OrgDbLicenseProvider = ORGDB_LICENSE_PERMANENT,
        orgDbLicMasterDat = ORGDB_LICENSE_PERMANENT,
        orgDbLicenseELicense = ORGDB_LICENSE_PERMANENT,
        orgDbLicenseLimitedELicense = ORGDB_LICENSE_TEMPORARY
    }
}
