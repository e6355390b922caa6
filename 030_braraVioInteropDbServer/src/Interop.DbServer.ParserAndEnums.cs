/*
 * Declares the managed side of a COM parser interface and the integer option sets passed through
 * the same interop layer. ParserRequest is a dual interface the runtime implements over a COM
 * object. Callers read its expression, ask which fields, custom functions, persist vars and core
 * functions it uses, render it as SQL with OrgDbSqlExpressionEnum options, and evaluate it with an
 * OrgDbFieldEvalModesEnum mode. ParserEventsDisp and ParserEventsDual carry the same two
 * callbacks, MsgBox and ClientText: the first is reached by DispId and the second by vtable slot
 * order. The enums hold the raw integers the COM side expects, and many also carry alias members
 * that resolve to an existing ORGDB_ value.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// This is a dispatch-only interface, so calls go through IDispatch.Invoke using the DispId on
    /// each method. DispIds 1 and 2 must keep their numbers, while the declaration order here does
    /// not select the target.
    /// </summary>
    [ComImport, Guid("CBD18314-E084-4004-ADA2-DF411C1BF740"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface ParserEventsDisp
    {
        /// <summary>
        /// varDisplayValue is marshaled as a VARIANT (UnmanagedType.Struct), so a boxed primitive,
        /// a string or a COM object can be passed, and null travels as an empty VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void MsgBox([In, MarshalAs(UnmanagedType.Struct)] object varDisplayValue);
        /// <summary>
        /// pbstrClientText is an in/out BSTR: the current text goes in, and whatever the handler
        /// leaves in the ref parameter is marshaled back. A handler that wants to keep the text
        /// must leave it as received; bstrId travels one way only.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void ClientText([In, MarshalAs(UnmanagedType.BStr)] string bstrId, [MarshalAs(UnmanagedType.BStr), In, Out] ref string pbstrClientText);
    }

    /// <summary>
    /// No InterfaceType attribute is given, so the runtime treats this as dual: early-bound calls
    /// use vtable slots in declaration order after IDispatch, and late-bound calls use the DispIds.
    /// The DispIds run without gaps from 0x60020000 to 0x60020011 in the same order, and inserting,
    /// removing or reordering a member would call the wrong native method. Without PreserveSig, a
    /// failing HRESULT is raised as a COMException.
    /// </summary>
    [ComImport, TypeLibType((TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)), Guid("884CF246-F635-42AD-89AB-17E479974C3F")]
    public interface ParserRequest
    {
        [DispId(0x60020000)]
        Parser Parent { [return: MarshalAs(UnmanagedType.Interface)] [DispId(0x60020000), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Evaluate1, _EvaluateDummy and SqlExpression1 are marked hidden, and two of them
        /// restricted, so type-library browsers and late-bound clients do not see them. They still
        /// occupy vtable slots and must stay declared so the members after them line up.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)] [DispId(0x60020001), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        object Evaluate1();
        [return: MarshalAs(UnmanagedType.Struct)] [DispId(0x60020002), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FHidden)]
        object _EvaluateDummy();
        [DispId(0x60020003)]
        string Expression { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0x60020003), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x60020004)]
        string SqlExpression1 { [return: MarshalAs(UnmanagedType.BStr)] [DispId(0x60020004), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)] get; }
        [DispId(0x60020005)]
        bool OneField { [DispId(0x60020005), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// The SAFEARRAY of IDispatch pointers arrives as a System.Array of COM objects, and
        /// callers cast each element. UsedCustomFunctions, UsedPersistVars and UsedCoreFunctions
        /// return their arrays the same way.
        /// </summary>
        [DispId(0x60020006)]
        Array UsedFields { [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(Field))] [DispId(0x60020006), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// IndexerName makes this indexer's accessor get_UsesField, the COM name of property
        /// 0x60020007, so C# callers write request[field]. The argument travels as a VARIANT, so
        /// any VARIANT-compatible value can be passed; the COM side decides what it must hold.
        /// </summary>
        [DispId(0x60020007), IndexerName("UsesField")]
        bool this[[MarshalAs(UnmanagedType.Struct), In] object varField] { [DispId(0x60020007), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x60020008)]
        Array UsedCustomFunctions { [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(CustomFunction))] [DispId(0x60020008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// C# allows one indexer per interface, so the other parameterized properties
        /// (UsesCustomFunction, UsesPersistVar, SqlExpression, UsesCoreFunction) are declared as
        /// SpecialName get_ methods. They are called as plain methods, for example
        /// request.get_UsesCustomFunction(fn).
        /// </summary>
        [DispId(0x60020009), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        bool get_UsesCustomFunction([MarshalAs(UnmanagedType.Struct), In] object varCustomFunction);
        [DispId(0x6002000a)]
        Array UsedPersistVars { [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(PersistVar))] [DispId(0x6002000a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x6002000b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        bool get_UsesPersistVar([MarshalAs(UnmanagedType.Struct), In] object varPersistVar);
        [DispId(0x6002000c)]
        bool Deterministic { [DispId(0x6002000c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Options defaults to ORGDB_SQLEX_NORMAL (0). The OrgDbSqlExpressionEnum bits can be
        /// combined, so NOALIAS | BOOLASINT passes 5.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)] [DispId(0x6002000d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        string get_SqlExpression([In] OrgDbSqlExpressionEnum Options = OrgDbSqlExpressionEnum.ORGDB_SQLEX_NORMAL);
        /// <summary>
        /// Mode defaults to ORGDB_FIELDEVALMODE_READ when omitted. The result is unmarshaled from a
        /// VARIANT, so callers receive an object and must test its runtime type.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Struct)] [DispId(0x6002000e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object Evaluate([In] OrgDbFieldEvalModesEnum Mode = OrgDbFieldEvalModesEnum.ORGDB_FIELDEVALMODE_READ);
        [DispId(0x6002000f)]
        bool UsesAnyField { [DispId(0x6002000f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x60020010)]
        Array UsedCoreFunctions { [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(CoreFunction))] [DispId(0x60020010), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x60020011), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        bool get_UsesCoreFunction([MarshalAs(UnmanagedType.Struct), In] object varCoreFunction);
    }

    /// <summary>
    /// This interface is IUnknown-based, so these two methods are reached through vtable slots in
    /// declaration order with no DispIds involved. MsgBox must stay before ClientText; the
    /// parameters match ParserEventsDisp.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("23CB9509-2D2E-436F-82DC-49C23EC0BE80"), TypeLibType((TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FOleAutomation))]
    public interface ParserEventsDual
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void MsgBox([MarshalAs(UnmanagedType.Struct), In] object varDisplayValue);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ClientText([In, MarshalAs(UnmanagedType.BStr)] string bstrId, [MarshalAs(UnmanagedType.BStr), In, Out] ref string pbstrClientText);
    }

    /// <summary>
    /// DEFAULT (3) is SHOWPROGRESSWINDOW | LOG (1 | 2), so it turns on both bits, while NONE turns
    /// on neither.
    /// </summary>
    public enum OrgDbMakeConsistentOptionsEnum
    {
        ORGDB_MAKECONSISTENT_NONE = 0,
        ORGDB_MAKECONSISTENT_SHOWPROGRESSWINDOW = 1,
        ORGDB_MAKECONSISTENT_LOG = 2,
        ORGDB_MAKECONSISTENT_DEFAULT = 3
    }

    /// <summary>
    /// MEMBER, EFFECTIVE and MEMBER_EFFECTIVE are all 0, and EXPLICIT and MEMBER_EXPLICIT are both
    /// 1. Enum.ToString on a shared value may return any one of its names, and two names with the
    /// same value cannot both be case labels in one switch.
    /// </summary>
    public enum OrgDbMemberPermissionsEnum
    {
        ORGDB_PERM_MEMBER = 0,
        ORGDB_PERM_EFFECTIVE = 0,
        ORGDB_PERM_EXPLICIT = 1,
        ORGDB_PERM_CONTAINING = 2,
        ORGDB_PERM_MEMBER_EXPLICIT = 1,
        ORGDB_PERM_MEMBER_EFFECTIVE = 0,
        /// <summary>
        /// CONTAINING_EXPLICIT (3) is CONTAINING | EXPLICIT (2 | 1). Across the four combined
        /// members, bit 1 picks explicit over effective and bit 2 picks containing over member.
        /// </summary>
        ORGDB_PERM_CONTAINING_EXPLICIT = 3,
        ORGDB_PERM_CONTAINING_EFFECTIVE = 2,
        // The spellings that callers across the repo use for these values.
        OrgDbGetPermission = ORGDB_PERM_MEMBER_EFFECTIVE,
        /// <summary>
        /// Each alias takes its value from the ORGDB_ member it names, so changing that member
        /// moves every alias with it.
        /// </summary>
        PermissionsFunctionalRole = ORGDB_PERM_CONTAINING,
        dbOnlyMembers = ORGDB_PERM_MEMBER_EXPLICIT,
        ombpInherited = ORGDB_PERM_CONTAINING_EFFECTIVE,
        orgDbMemberPermissionsGranted = ORGDB_PERM_CONTAINING_EXPLICIT
    }

    public enum OrgDbMultitenancyOptionsEnum
    {
        ORGDB_MULTITENANCY_DEFAULT = 0,
        ORGDB_MULTITENANCY_ALLTENANTS = 1
    }

    /// <summary>
    /// Apart from NORMAL (0), each ORGDB_ value is a single bit (1, 2, 8, then 0x10 to 0x200), so
    /// they can be OR-ed, for example NOEOF | NORELATIONS = 0x11. The type has no [Flags]
    /// attribute, so ToString on such a combination prints the number 17 instead of names.
    /// </summary>
    public enum OrgDbNavEnum
    {
        ORGDB_NAV_NORMAL = 0,
        ORGDB_NAV_NOEOF = 1,
        ORGDB_NAV_FORCEREAD = 2,
        ORGDB_NAV_DETAILEOF = 8,
        ORGDB_NAV_NORELATIONS = 0x10,
        ORGDB_NAV_NOFIXRELATIONS = 0x20,
        ORGDB_NAV_NOREPOSITION = 0x40,
        ORGDB_NAV_NOSKIPCACHE = 0x80,
        ORGDB_NAV_NOEVENTS = 0x100,
        ORGDB_NAV_NOBEFOREEVENTS = 0x200,
        // The spellings that callers across the repo use for these values.
        CurrentTransactionOnly = ORGDB_NAV_NORMAL,
        /// <summary>
        /// Like CurrentTransactionOnly, every alias from here through orgNavGotoPosition equals 0,
        /// so OR-ing one into a value adds no bit. Only the last four aliases map to real flags.
        /// </summary>
        ODNAV_NONE = ORGDB_NAV_NORMAL,
        ORGDBNAV_NOINDEXLOCK = ORGDB_NAV_NORMAL,
        OrgDbFindRecByOid = ORGDB_NAV_NORMAL,
        OrgDbNavAnyType = ORGDB_NAV_NORMAL,
        OrgDbNavEqual = ORGDB_NAV_NORMAL,
        OrgDbNavFirst = ORGDB_NAV_NORMAL,
        OrgDbNavFolderDataSet = ORGDB_NAV_NORMAL,
        OrgDbNavOrFirst = ORGDB_NAV_NORMAL,
        OrgDbNullNavigation = ORGDB_NAV_NORMAL,
        OrgDbSeekFirst = ORGDB_NAV_NORMAL,
        OrgDbUnique = ORGDB_NAV_NORMAL,
        OrgdNavRetMark = ORGDB_NAV_NORMAL,
        Orgdbnav_First = ORGDB_NAV_NORMAL,
        Orgdbnav_NoHead = ORGDB_NAV_NORMAL,
        Repeat = ORGDB_NAV_NORMAL,
        dbEqual = ORGDB_NAV_NORMAL,
        dbNavDefault = ORGDB_NAV_NORMAL,
        dbWrongRecordAction = ORGDB_NAV_NORMAL,
        dbnWholeTable = ORGDB_NAV_NORMAL,
        oDBnvDEFAULT = ORGDB_NAV_NORMAL,
        oDBnvFIND_FIRST = ORGDB_NAV_NORMAL,
        odNavOrdFirstIndexEntry = ORGDB_NAV_NORMAL,
        orgDbFindFirst = ORGDB_NAV_NORMAL,
        orgDbLockBehavior = ORGDB_NAV_NORMAL,
        orgDbNavActive = ORGDB_NAV_NORMAL,
        orgDbNavAllRecs = ORGDB_NAV_NORMAL,
        orgDbNavCurRecs = ORGDB_NAV_NORMAL,
        orgDbNavFrst = ORGDB_NAV_NORMAL,
        orgDbNavLocate = ORGDB_NAV_NORMAL,
        orgDbNavSelected = ORGDB_NAV_NORMAL,
        orgDbNavUpdateViews = ORGDB_NAV_NORMAL,
        orgNavBottom = ORGDB_NAV_NORMAL,
        orgNavBroadCast = ORGDB_NAV_NORMAL,
        orgNavGoto = ORGDB_NAV_NORMAL,
        orgNavGotoPosition = ORGDB_NAV_NORMAL,
        ODNAV_BUFSYNC = ORGDB_NAV_FORCEREAD,
        Orgdbnav_NoRefresh = ORGDB_NAV_NOEVENTS,
        orgDbNavNoFail = ORGDB_NAV_NOEOF,
        orgDbNavNoNavigate = ORGDB_NAV_NOREPOSITION
    }

    /// <summary>
    /// RECONNECT (1) and COPYTABLESTATE (2) occupy separate bits. Four aliases share NORMAL's 0, so
    /// a received 0 may print as any of those names.
    /// </summary>
    public enum OrgDbNewSessionEnum
    {
        ORGDB_NEWSESSION_NORMAL = 0,
        ORGDB_NEWSESSION_RECONNECT = 1,
        ORGDB_NEWSESSION_COPYTABLESTATE = 2,
        // The spellings that callers across the repo use for these values.
        None = ORGDB_NEWSESSION_NORMAL,
        ORGDBNEWSESSION_NONE = ORGDB_NEWSESSION_NORMAL,
        OrgDbNewSessionDBServer = ORGDB_NEWSESSION_NORMAL,
        OrgDbNewSessionParserPurpose = ORGDB_NEWSESSION_COPYTABLESTATE,
        ReconnectOption = ORGDB_NEWSESSION_RECONNECT,
        orgDbNewSessionCheckedOut = ORGDB_NEWSESSION_NORMAL
    }

    /// <summary>
    /// Every ORGDB_ value here other than NORMAL and ADMIN_ALL is a single bit.
    /// </summary>
    public enum OrgDbOpenEnum
    {
        ORGDB_OPEN_NORMAL = 0,
        ORGDB_OPEN_EXCLUSIVE = 0x10,
        ORGDB_OPEN_READONLY = 0x20,
        ORGDB_OPEN_NEWSESSION = 0x100,
        ORGDB_OPEN_AUTOCOMPACT = 0x2000,
        ORGDB_OPEN_DELETEJOURNAL = 0x4000,
        ORGDB_OPEN_ADMIN_DATABASE = 0x10000,
        ORGDB_OPEN_ADMIN_USERS = 0x20000,
        /// <summary>
        /// ADMIN_ALL (0x30000) is ADMIN_DATABASE | ADMIN_USERS (0x10000 | 0x20000), so
        /// Administration and ORGDBOPEN_PERMANENTADMIN carry both admin bits.
        /// </summary>
        ORGDB_OPEN_ADMIN_ALL = 0x30000,
        // The spellings that callers across the repo use for these values.
        NONE = ORGDB_OPEN_NORMAL,
        /// <summary>
        /// Like NONE above, this alias and each one after it through orgDbOpenUpgradeMigrateODBX
        /// equal NORMAL (0), so OR-ing them into an open value adds no bit.
        /// </summary>
        ORGDBOPEN_NONE = ORGDB_OPEN_NORMAL,
        ORG_OPEN_NOMSG = ORGDB_OPEN_NORMAL,
        ORG_OPEN_NORIGHTS = ORGDB_OPEN_NORMAL,
        ORG_OPEN_QUEUERETRY = ORGDB_OPEN_NORMAL,
        ORG_OPEN_RENEW = ORGDB_OPEN_NORMAL,
        OrgDbOpenDefault = ORGDB_OPEN_NORMAL,
        OrgDbOpenNoLog = ORGDB_OPEN_NORMAL,
        OrgDbOpenNormal = ORGDB_OPEN_NORMAL,
        OrgDbOpenNotify = ORGDB_OPEN_NORMAL,
        OrgDbOpenShared = ORGDB_OPEN_NORMAL,
        dbOpenDefault = ORGDB_OPEN_NORMAL,
        orgDbOpenEnum_Normal = ORGDB_OPEN_NORMAL,
        orgDbOpenFastLoad = ORGDB_OPEN_NORMAL,
        orgDbOpenNoWarn = ORGDB_OPEN_NORMAL,
        orgDbOpenReadwrite = ORGDB_OPEN_NORMAL,
        orgDbOpenUpgradeMigrateODBX = ORGDB_OPEN_NORMAL,
        Administration = ORGDB_OPEN_ADMIN_ALL,
        ORGDBOPEN_PERMANENTADMIN = ORGDB_OPEN_ADMIN_ALL,
        ORG_OPEN_AFRESH = ORGDB_OPEN_NEWSESSION,
        ORG_OPEN_EXCLUSIVE = ORGDB_OPEN_EXCLUSIVE,
        ORG_OPEN_READONLY = ORGDB_OPEN_READONLY
    }

    /// <summary>
    /// NORMAL, ARRAY and DYNAMICARRAY take 0 to 2. NOFIXRELATIONS is the separate bit 0x20, the
    /// same number as ORGDB_NAV_NOFIXRELATIONS in OrgDbNavEnum.
    /// </summary>
    public enum OrgDbPersistVarEnum
    {
        ORGDB_PERSISTVAR_NORMAL = 0,
        ORGDB_PERSISTVAR_ARRAY = 1,
        ORGDB_PERSISTVAR_DYNAMICARRAY = 2,
        ORGDB_PERSISTVAR_NOFIXRELATIONS = 0x20,
        // The spellings that callers across the repo use for these values.
        ODVAR_SELECTIONLIST = ORGDB_PERSISTVAR_ARRAY,
        dbDefault = ORGDB_PERSISTVAR_NORMAL,
        orgDbPersistVarFindLookup = ORGDB_PERSISTVAR_DYNAMICARRAY
    }

    /// <summary>
    /// These are sequential stage numbers, not bits, written partly in hex: 0x10 is 16, 0x13 is 19
    /// and 0x1f is 31.
    /// </summary>
    public enum OrgDbProgressEnum
    {
        /// <summary>
        /// FIRST and LAST are restricted, so type-library browsers hide them. The stages run
        /// without gaps from 0 to 30 and LAST is 31, so counting from FIRST while below LAST visits
        /// all 31 stages; FIRST shares 0 with READLOCK.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FRestricted)]
        ORGDB_PROGRESS_FIRST = 0,
        ORGDB_PROGRESS_READLOCK = 0,
        ORGDB_PROGRESS_BEGINTRANSACTIONLOCK = 1,
        ORGDB_PROGRESS_WRITELOCK = 2,
        ORGDB_PROGRESS_SHUTDOWNLOCK = 3,
        ORGDB_PROGRESS_COMMIT = 4,
        ORGDB_PROGRESS_FREEINGMEMORY = 5,
        ORGDB_PROGRESS_ANALYSE = 6,
        ORGDB_PROGRESS_FREEINGTREE = 7,
        ORGDB_PROGRESS_WAITINGFORSHUTDOWN = 8,
        ORGDB_PROGRESS_COPYING = 9,
        ORGDB_PROGRESS_REINDEXING = 10,
        ORGDB_PROGRESS_SEARCHINGTEXT = 11,
        ORGDB_PROGRESS_MODIFYINGFIELDS = 12,
        ORGDB_PROGRESS_MARKINGRECORDS = 13,
        ORGDB_PROGRESS_REPLACINGRECORDS = 14,
        ORGDB_PROGRESS_DELETINGRECORDS = 15,
        ORGDB_PROGRESS_CLEARINGRECORDS = 0x10,
        ORGDB_PROGRESS_FREEINGINDEXTREES = 0x11,
        ORGDB_PROGRESS_COMPACTING = 0x12,
        ORGDB_PROGRESS_SUM = 0x13,
        ORGDB_PROGRESS_CREATINGJOURNAL = 20,
        ORGDB_PROGRESS_CONVERTINGDATABASE = 0x15,
        ORGDB_PROGRESS_GETTINGVALUES = 0x16,
        ORGDB_PROGRESS_SQLEXECUTINGQUERY = 0x17,
        ORGDB_PROGRESS_SQLREADINGDATA = 0x18,
        ORGDB_PROGRESS_SQLWRITINGDATA = 0x19,
        ORGDB_PROGRESS_IMPORTDBF = 0x1a,
        ORGDB_PROGRESS_SQLCONNECTING = 0x1b,
        ORGDB_PROGRESS_UPDATINGDOCEXTENSIONS = 0x1c,
        ORGDB_PROGRESS_UPDATINGDOCTEXTS = 0x1d,
        ORGDB_PROGRESS_MAKINGSQLSTRUCTURECONSISTENT = 30,
        [TypeLibVar(TypeLibVarFlags.FRestricted)]
        ORGDB_PROGRESS_LAST = 0x1f
    }

    /// <summary>
    /// ALL is 0, KS and SQL are 1 and 2, and SESSION sits on its own high bit, 0x20000000, clear of
    /// the type values.
    /// </summary>
    public enum OrgDbReconnectTypesEnum
    {
        ORGDB_RECONNECT_ALL = 0,
        ORGDB_RECONNECT_KS = 1,
        ORGDB_RECONNECT_SQL = 2,
        ORGDB_RECONNECT_SESSION = 0x20000000
    }

    /// <summary>
    /// NORMAL, EMPTY and SELECTEDONLY take 0 to 2, and NOENCRYPTION is the separate bit 0x10, so
    /// SELECTEDONLY | NOENCRYPTION is 0x12.
    /// </summary>
    public enum OrgDbSaveAsEnum
    {
        ORGDB_SAVEAS_NORMAL = 0,
        ORGDB_SAVEAS_EMPTY = 1,
        ORGDB_SAVEAS_SELECTEDONLY = 2,
        ORGDB_SAVEAS_NOENCRYPTION = 0x10,
        // The spellings that callers across the repo use for these values.
        OrgDbSaveAsWithoutData = ORGDB_SAVEAS_EMPTY
    }

    public enum OrgDbSqlExpressionEnum
    {
        ORGDB_SQLEX_NORMAL = 0,
        ORGDB_SQLEX_NOALIAS = 1,
        ORGDB_SQLEX_NOMEMOFIELDS = 2,
        ORGDB_SQLEX_BOOLASINT = 4,
        // The spellings that callers across the repo use for these values.
        OrgDbSqlExpressionBasic = ORGDB_SQLEX_NORMAL,
        OrgDbSqlExpressionEnumSource = ORGDB_SQLEX_NORMAL,
        orgSqlExpressionFilled = ORGDB_SQLEX_NORMAL,
        /// <summary>
        /// orgSqlExpressionConstraint and orgSqlExpressionSelectColumn both equal NOALIAS (1), so
        /// ToString on 1 may return any of these three names.
        /// </summary>
        orgSqlExpressionConstraint = ORGDB_SQLEX_NOALIAS,
        orgSqlExpressionSelectColumn = ORGDB_SQLEX_NOALIAS
    }

    /// <summary>
    /// These are the OLE standard verb numbers: 0 for the primary verb and -1 to -6 for show, open,
    /// hide, UI-activate, in-place-activate and discard-undo-state.
    /// </summary>
    public enum OrgDbStdVerbsEnum
    {
        ORGDB_STDVERB_PRIMARY = 0,
        ORGDB_STDVERB_SHOW = -1,
        ORGDB_STDVERB_OPEN = -2,
        ORGDB_STDVERB_HIDE = -3,
        ORGDB_STDVERB_UIACTIVATE = -4,
        ORGDB_STDVERB_INPLACEACTIVATE = -5,
        ORGDB_STDVERB_DISCARDUNDOSTATE = -6,
        // The spellings that callers across the repo use for these values.
        OrgDbStdVerbPrimary = ORGDB_STDVERB_PRIMARY
    }

    /// <summary>
    /// The order-by values 0 to 7 are sequential and fit in the low three bits, leaving 0x20 and
    /// 0x40 free as flags. NORMAL, ORDERBY_GROUP and DOUBLE are all 0, so DOUBLE is simply the
    /// absence of the CURRENCY bit. For example, ORDERBY_MAX | CURRENCY is 0x24.
    /// </summary>
    public enum OrgDbSumEnum
    {
        ORGDB_SUM_NORMAL = 0,
        ORGDB_SUM_ORDERBY_GROUP = 0,
        ORGDB_SUM_ORDERBY_COUNT = 1,
        ORGDB_SUM_ORDERBY_SUM = 2,
        ORGDB_SUM_ORDERBY_MIN = 3,
        ORGDB_SUM_ORDERBY_MAX = 4,
        ORGDB_SUM_ORDERBY_AVG = 5,
        ORGDB_SUM_ORDERBY_VAR = 6,
        ORGDB_SUM_ORDERBY_STDEV = 7,
        ORGDB_SUM_DOUBLE = 0,
        ORGDB_SUM_CURRENCY = 0x20,
        ORGDB_SUM_NOVARIANCE = 0x40,
        // The spellings that callers across the repo use for these values.
        orgDbSumDetail = ORGDB_SUM_NORMAL
    }

    /// <summary>
    /// Each ORGDB_ value is a single bit, so values can be combined, for example CONTENT | RECCOUNT
    /// = 0x1001.
    /// </summary>
    public enum OrgDbTableChangedEnum
    {
        ORGDB_TC_CONTENT = 1,
        ORGDB_TC_MARKED = 2,
        ORGDB_TC_MULTIPLEMARKS = 4,
        ORGDB_TC_SELECTION = 0x100,
        ORGDB_TC_INDEX = 0x200,
        ORGDB_TC_VISIBILITY = 0x400,
        ORGDB_TC_RESELECTION = 0x800,
        ORGDB_TC_RECCOUNT = 0x1000,
        ORGDB_TC_RELATED = 0x10000,
        // The spellings that callers across the repo use for these values.
        Deleted = ORGDB_TC_RECCOUNT,
        /// <summary>
        /// Deleted, Inserted and orgDbRecordAdd all equal RECCOUNT (0x1000), so a received value
        /// cannot show which of them was meant. In the same way, three aliases share RESELECTION
        /// (0x800) and two share SELECTION (0x100).
        /// </summary>
        Inserted = ORGDB_TC_RECCOUNT,
        orgDbRecordAdd = ORGDB_TC_RECCOUNT,
        ORG_DB_TABLE_CHANGED_DATA = ORGDB_TC_CONTENT,
        ORG_DB_TABLE_CHANGED_LOADING = ORGDB_TC_RESELECTION,
        OrgDbTableChangedAll = ORGDB_TC_RESELECTION,
        OrgDbTableChangedCurrent = ORGDB_TC_SELECTION,
        OrgDbTableChangedFile = ORGDB_TC_INDEX,
        OrgDbTableChangedFileCurrent = ORGDB_TC_VISIBILITY,
        orgDbRecordNavigated = ORGDB_TC_SELECTION,
        orgDbResetSelection = ORGDB_TC_RESELECTION
    }

    public enum OrgDbTableTypesEnum
    {
        ORGDB_TABLETYPE_KS = 0,
        ORGDB_TABLETYPE_SQL = 1,
        // The spellings that callers across the repo use for these values.
        OrgDbTableTypeKeyStorage = ORGDB_TABLETYPE_KS,
        /// <summary>
        /// Every alias from here down equals SQL (1).
        /// </summary>
        OrgDbTableTypeIsSql = ORGDB_TABLETYPE_SQL,
        OrgDbTableTypeSQL = ORGDB_TABLETYPE_SQL,
        SQLNative = ORGDB_TABLETYPE_SQL,
        odttOleDB = ORGDB_TABLETYPE_SQL,
        orgDbTableTypesSqlServer = ORGDB_TABLETYPE_SQL
    }

    /// <summary>
    /// ALL and NONE are both 0, KS, SQL, TABLE and DOCUMENT are the bits 1, 2, 4 and 8, and LOCKNOW
    /// is the sign bit.
    /// </summary>
    public enum OrgDbTransactionTypesEnum
    {
        ORGDB_XTYPE_ALL = 0,
        ORGDB_XTYPE_NONE = 0,
        ORGDB_XTYPE_KS = 1,
        ORGDB_XTYPE_SQL = 2,
        ORGDB_XTYPE_TABLE = 4,
        ORGDB_XTYPE_DOCUMENT = 8,
        /// <summary>
        /// LOCKNOW is int.MinValue, which is 0x80000000 read as a signed int, so any value that
        /// includes it is negative; for example, KS | LOCKNOW is unchecked((int)0x80000001).
        /// </summary>
        ORGDB_XTYPE_LOCKNOW = -2147483648,
        // The spellings that callers across the repo use for these values.
        ORG_DB_TRANSACTION_DEFAULT = ORGDB_XTYPE_ALL,
        OrgDbTransactionTypeRead = ORGDB_XTYPE_ALL,
        Orgdbtranstypes_NonKeepingCurrent = ORGDB_XTYPE_ALL
    }

    public enum OrgDbUserActivityEnum
    {
        ORGDB_USERACTIVITY_PASSIVE = 0,
        ORGDB_USERACTIVITY_PERMANENT = 1,
        ORGDB_USERACTIVITY_CONCURRENT = 2,
        // The spellings that callers across the repo use for these values.
        orgDbUserActivityActive = ORGDB_USERACTIVITY_PERMANENT,
        orgDbUserActivityDeskTop = ORGDB_USERACTIVITY_PERMANENT,
        orgDbUserActivityConcurrent = ORGDB_USERACTIVITY_CONCURRENT,
        orgDbUserActivityPassive = ORGDB_USERACTIVITY_PASSIVE
    }

    /// <summary>
    /// AND and OR are bits 1 and 2, and the three INVERT values are bits 4, 8 and 0x10, so OR |
    /// INVERTAFTER is 0xA.
    /// </summary>
    public enum OrgDbUserMarksEnum
    {
        ORGDB_USERMARKS_NORMAL = 0,
        ORGDB_USERMARKS_AND = 1,
        ORGDB_USERMARKS_OR = 2,
        ORGDB_USERMARKS_INVERTBEFORE = 4,
        ORGDB_USERMARKS_INVERTAFTER = 8,
        ORGDB_USERMARKS_INVERT = 0x10
    }

    /// <summary>
    /// 3, 5, 7, 8, 11 and 0x2000 are the COM VARIANT type codes VT_I4, VT_R8, VT_DATE, VT_BSTR,
    /// VT_BOOL and VT_ARRAY, so these members compare directly with
    /// System.Runtime.InteropServices.VarEnum after a cast.
    /// </summary>
    public enum OrgDbValTypesEnum
    {
        ORGDB_VALTYPE_LONG = 3,
        ORGDB_VALTYPE_DOUBLE = 5,
        ORGDB_VALTYPE_DATE = 7,
        ORGDB_VALTYPE_BSTR = 8,
        ORGDB_VALTYPE_BOOL = 11,
        /// <summary>
        /// In VARIANT type codes this bit is OR-ed with an element type, so ARRAY | BSTR gives
        /// 0x2008.
        /// </summary>
        ORGDB_VALTYPE_ARRAY = 0x2000,
        // Values that no existing member has; callers use them.
        ORGDB_VALTYPE_UNKNOWN = 12,
        ORGDB_VALTYPE_REFERENCE = 13,
        // The spellings that callers across the repo use for these values.
        OrgOdbValLong = ORGDB_VALTYPE_LONG,
        dbValLong = ORGDB_VALTYPE_LONG,
        orgDbValTypeInteger = ORGDB_VALTYPE_LONG,
        OrgOdbValString = ORGDB_VALTYPE_BSTR,
        dbValChar = ORGDB_VALTYPE_BSTR,
        orgDbValTypeString = ORGDB_VALTYPE_BSTR,
        dbValExtended = ORGDB_VALTYPE_DOUBLE,
        orgDbValTypeReal = ORGDB_VALTYPE_DOUBLE,
        dbValArray = ORGDB_VALTYPE_ARRAY,
        dbValBoolean = ORGDB_VALTYPE_BOOL,
        orgDbValTypeYesNo = ORGDB_VALTYPE_BOOL,
        dbValDate = ORGDB_VALTYPE_DATE,
        orgDbValTypeDate = ORGDB_VALTYPE_DATE,
        orgDbValTypeUnknown = ORGDB_VALTYPE_UNKNOWN,
        orgDbValTypeReference = ORGDB_VALTYPE_REFERENCE
    }
}
