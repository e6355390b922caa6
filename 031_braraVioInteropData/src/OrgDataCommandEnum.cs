/*
 * Gives names to integer command numbers, grouped into blocks that mostly start at round decimal
 * values: CMD_ALL_ members at 9000, a first CMD_USE_ block at 10000, CMD_CFG_ at 11000,
 * CMD_CTX_DOC_ at 12000, numbered workspace, index, macro and tenant slots between 12999 and
 * 14701, CMD_CFE_ at 20000 and three last members at 30000. Several names share one value, for
 * instance plain aliases and _FIRST/_LAST markers that bound a run of consecutive numbers, so code
 * can map slot n to FIRST + n - 1 or test whether a number lies in a run. Members tagged FHidden
 * stay ordinary values in .NET; the flag only hides them when the enum is exported to a COM type
 * library. C# compiles enum constants into the code that uses them, so a changed value reaches
 * other assemblies only after they are rebuilt, and numbers already stored or sent as plain
 * integers keep their old meaning.
 */
namespace braraVio.Interop.Data
{
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// Backed by int, since no base type is given; casting any int succeeds without error, e.g.
    /// (OrgDataCommandEnum)9000 is CMD_ALL_FILE_EXIT and (OrgDataCommandEnum)9002 is a valid but
    /// unnamed value, so numbers from outside need Enum.IsDefined or a range test before they are
    /// trusted as a known command.
    /// </summary>
    public enum OrgDataCommandEnum
    {

        /// <summary>
        /// The only member below 9000, standing alone outside every block; FHidden hides it in an
        /// exported type library, but the number 1 still works from C# and from COM callers.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_ALL_RIBBON_SYSMENU = 1,

        /// <summary>
        /// 0x2328 is 9000, the start of the CMD_ALL_FILE_ run; the next two lines give this same
        /// number two more names.
        /// </summary>
        CMD_ALL_FILE_EXIT = 0x2328,
        /// <summary>
        /// With three names on 9000, Enum.ToString and Enum.GetName may return any one of them,
        /// because .NET does not fix which name wins for a duplicate value, so no code should
        /// depend on that text.
        /// </summary>
        orgDataCommandAppQuit = CMD_ALL_FILE_EXIT,
        /// <summary>
        /// Comparing against Close, orgDataCommandAppQuit or CMD_ALL_FILE_EXIT gives the same
        /// result, and a switch may carry only one of them as a case label, since duplicate case
        /// values do not compile.
        /// </summary>
        Close = CMD_ALL_FILE_EXIT,

        CMD_ALL_FILE_RECONNECT = 0x2329,

        /// <summary>
        /// 0x2332 is 9010; the view commands go in groups of ten: 9010-9011, 9020-9023, 9030-9033,
        /// 9040-9042, then 9070 for the server log.
        /// </summary>
        CMD_ALL_VIEW_SELECTVIEW = 0x2332,

        CMD_ALL_VIEW_WORKSPACEVIEW = 0x2333,

        /// <summary>
        /// Each PREV member in this enum is followed by its NEXT at one higher, e.g. 9020 and 9021
        /// here, 9022 and 9023 for forms, 13020 and 13021 for workspaces.
        /// </summary>
        CMD_ALL_VIEW_PREVTABLE = 0x233c,

        CMD_ALL_VIEW_NEXTTABLE = 0x233d,

        CMD_ALL_VIEW_PREVFORM = 0x233e,

        CMD_ALL_VIEW_NEXTFORM = 0x233f,

        CMD_ALL_VIEW_FORMANDLIST = 0x2346,

        CMD_ALL_VIEW_FORM = 0x2347,

        CMD_ALL_VIEW_LIST = 0x2348,

        CMD_ALL_VIEW_TOGGLE = 0x2349,

        CMD_ALL_VIEW_PREVCONTROL = 0x2350,

        CMD_ALL_VIEW_NEXTCONTROL = 0x2351,

        CMD_ALL_VIEW_LEAVECONTROL = 0x2352,

        CMD_ALL_VIEW_SERVERLOG = 0x236e,

        /// <summary>
        /// 0x25e4 is 9700, where the help commands begin; 9710-9712, 9720 and 9722 follow, leaving
        /// gaps that no member uses.
        /// </summary>
        CMD_ALL_HELP_DB = 0x25e4,

        CMD_ALL_HELP_TOC = 0x25ee,

        CMD_ALL_HELP_INDEX = 0x25ef,

        CMD_ALL_HELP_SEARCH = 0x25f0,

        CMD_ALL_HELP_ABOUT = 0x25f8,

        CMD_ALL_HELP_HOMEPAGE = 0x25fa,

        /// <summary>
        /// 0x2710 is 10000, start of the first CMD_USE_ block; inside a group the values step by
        /// one but leave holes, such as 10002 between LABELS at 10001 and OLAP at 10003.
        /// </summary>
        CMD_USE_FILE_REPORT = 0x2710,

        CMD_USE_FILE_LABELS = 0x2711,

        CMD_USE_FILE_OLAP = 0x2713,

        CMD_USE_FILE_IMPORT = 0x2714,

        CMD_USE_FILE_EXPORT = 0x2715,

        CMD_USE_FILE_SYNCHRONIZE = 0x2716,

        /// <summary>
        /// 0x2774 is 10100; EDIT_NEW_RECORD below is a second name for it, with the same ToString
        /// and case-label rules as the aliases of 9000.
        /// </summary>
        CMD_USE_EDIT_NEWRECORD = 0x2774,
        EDIT_NEW_RECORD = CMD_USE_EDIT_NEWRECORD,

        CMD_USE_EDIT_DUPLICATERECORD = 0x2775,

        CMD_USE_EDIT_EDITRECORD = 0x2776,

        CMD_USE_EDIT_UPDATERECORD = 0x2777,

        CMD_USE_EDIT_DELETERECORD = 0x2778,

        CMD_USE_EDIT_DELETEDETAIL = 0x2779,

        CMD_USE_EDIT_REFRESHRECORD = 0x277a,

        CMD_USE_EDIT_MARKRECORD = 0x277b,

        CMD_USE_EDIT_MOVERECORD = 0x277c,

        CMD_USE_EDIT_NEWTASK = 0x277d,

        CMD_USE_EDIT_UPDATEANDNEWRECORD = 0x277e,

        CMD_USE_EDIT_NEWFAVORITE = 0x277f,

        CMD_USE_EDIT_COPYHYPERLINK = 0x2780,

        /// <summary>
        /// 0x2788 is 10120, a separate run of ten for undo and clipboard commands, after the record
        /// commands that end at 10112.
        /// </summary>
        CMD_USE_EDIT_UNDO = 0x2788,

        CMD_USE_EDIT_CUT = 0x2789,

        CMD_USE_EDIT_COPY = 0x278a,

        CMD_USE_EDIT_PASTE = 0x278b,

        /// <summary>
        /// 0x27d8 is 10200 for the view commands, up to ALLTENANTS at 10240.
        /// </summary>
        CMD_USE_VIEW_INDEXES = 0x27d8,

        CMD_USE_VIEW_TENANTS = 0x27d9,

        CMD_USE_VIEW_ALARMLIST = 0x27e2,

        CMD_USE_VIEW_BIRTHDAYLIST = 0x27e3,

        CMD_USE_VIEW_OTHERLISTS = 0x27e4,

        CMD_USE_VIEW_DOCPREVIEW = 0x27e5,

        CMD_USE_VIEW_INFORMATION = 0x27e6,

        CMD_USE_VIEW_CALENDAR = 0x27e7,

        CMD_USE_VIEW_TASKS = 0x27e8,

        CMD_USE_VIEW_ALLACTIVITIES = 0x27e9,

        CMD_USE_VIEW_EPOSTMANAGER = 0x27ea,

        CMD_USE_VIEW_FAVORITES = 0x27eb,

        CMD_USE_VIEW_REFRESH = 0x27ec,

        CMD_USE_VIEW_ADDRESSOVERVIEW = 0x27ed,

        CMD_USE_VIEW_ATTRIBUTEFILTERWIZARD = 0x27ee,

        CMD_USE_VIEW_PRIVACY = 0x27ef,

        CMD_USE_VIEW_PREVINDEX = 0x27f6,

        CMD_USE_VIEW_NEXTINDEX = 0x27f7,

        CMD_USE_VIEW_ALLTENANTS = 0x2800,

        /// <summary>
        /// 0x283c is 10300; the marking commands run 10300-10304 and then 10312-10319.
        /// </summary>
        CMD_USE_MARK_PREDEFINED = 0x283c,

        CMD_USE_MARK_EXPRESSION = 0x283d,

        CMD_USE_MARK_ALL = 0x283e,

        CMD_USE_MARK_NONE = 0x283f,

        CMD_USE_MARK_TOGGLE_ALL = 0x2840,

        CMD_USE_MARK_SHOWALL = 0x2848,

        CMD_USE_MARK_SHOWMARKED = 0x2849,

        CMD_USE_MARK_SHOWNOTMARKED = 0x284a,

        CMD_USE_MARK_SAVEMARKS = 0x284b,

        CMD_USE_MARK_RESTOREMARKS = 0x284c,

        CMD_USE_MARK_REPAIRMARKEDRECCOUNT = 0x284d,

        CMD_USE_MARK_SAVEMARKSDIALOG = 0x284e,

        CMD_USE_MARK_RESTOREMARKSDIALOG = 0x284f,

        /// <summary>
        /// 0x28a0 is 10400, start of the navigation group.
        /// </summary>
        CMD_USE_NAV_HIST_BACKWARD = 0x28a0,

        CMD_USE_NAV_HIST_FORWARD = 0x28a1,

        /// <summary>
        /// Seven record-movement values 10410-10416 in the order TOP, UPUP, UP, DN, DNDN, BOTTOM,
        /// SKIP, so moving toward the end always means a higher number until SKIP.
        /// </summary>
        CMD_USE_NAV_REC_TOP = 0x28aa,

        CMD_USE_NAV_REC_UPUP = 0x28ab,

        CMD_USE_NAV_REC_UP = 0x28ac,

        CMD_USE_NAV_REC_DN = 0x28ad,

        CMD_USE_NAV_REC_DNDN = 0x28ae,

        CMD_USE_NAV_REC_BOTTOM = 0x28af,

        CMD_USE_NAV_REC_SKIP = 0x28b0,

        /// <summary>
        /// 0x28b4 is 10420; the filter-form commands take 10420-10423, key search 10440-10442 and
        /// text search 10450-10453.
        /// </summary>
        CMD_USE_NAV_FILTERFORM = 0x28b4,

        CMD_USE_NAV_DOFILTERBYFORM = 0x28b5,

        CMD_USE_NAV_CLOSEFILTERFORM = 0x28b6,

        CMD_USE_NAV_CLEARFILTERFORM = 0x28b7,

        CMD_USE_NAV_FINDKEY = 0x28c8,

        CMD_USE_NAV_PREVKEY = 0x28c9,

        CMD_USE_NAV_NEXTKEY = 0x28ca,

        CMD_USE_NAV_FINDTEXT = 0x28d2,

        CMD_USE_NAV_PREVTEXT = 0x28d3,

        CMD_USE_NAV_NEXTTEXT = 0x28d4,

        CMD_USE_NAV_FIXRECORDS = 0x28d5,

        /// <summary>
        /// 10460 and 10461 are hidden from the type library, yet they stay inside the visible
        /// navigation group.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_NAV_FINDTOOL = 0x28dc,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_NAV_FINDTOOL_ACTIVATE = 0x28dd,

        /// <summary>
        /// 0x2904 is 10500; the EXTRA commands run to 10530, and the LINKS commands start at 10600
        /// below.
        /// </summary>
        CMD_USE_EXTRA_EXPREDIT = 0x2904,

        CMD_USE_EXTRA_APPLAUNCH = 0x290e,

        CMD_USE_EXTRA_CONNECTOUTLOOK = 0x290f,

        CMD_USE_EXTRA_PREFERENCES = 0x2910,

        CMD_USE_EXTRA_CONNECTONENOTE = 0x2911,

        CMD_USE_EXTRA_USERSETTINGS = 0x2918,

        CMD_USE_EXTRA_CHANGEPASSWORD = 0x2919,

        CMD_USE_EXTRA_CFGMODE = 0x2922,

        CMD_USE_LINKS_DIALOG = 0x2968,

        CMD_USE_LINKS_DIAGRAM = 0x2969,

        CMD_USE_LINKS_VISUALIZEWORKFLOW = 0x296a,

        /// <summary>
        /// 0x2a94 is 10900, the last number group of the first CMD_USE_ block.
        /// </summary>
        CMD_USE_LISTVIEW_DBLCLK = 0x2a94,

        /// <summary>
        /// Carries the CMD_ALL_ prefix but sits at 10901, inside the 10000-10999 CMD_USE_ block, so
        /// a test on the number range includes it and a test on the name prefix does not.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_ALL_SELECTVIEW_LEAVE = 0x2a95,

        /// <summary>
        /// 0x2af8 is 11000, start of the CMD_CFG_ block.
        /// </summary>
        CMD_CFG_FILE_REPORT = 0x2af8,

        CMD_CFG_FILE_LABELS = 0x2af9,

        CMD_CFG_FILE_IMPORT = 0x2b02,

        CMD_CFG_FILE_EXPORT = 0x2b03,

        CMD_CFG_FILE_IMPORTDBF = 0x2b04,

        CMD_CFG_FILE_SAVECOPYAS = 0x2b08,

        CMD_CFG_FILE_SAVEEMPTYCOPYAS = 0x2b09,

        CMD_CFG_FILE_SAVEPARTIALCOPYAS = 0x2b0a,

        CMD_CFG_FILE_COMPACT = 0x2b0c,

        CMD_CFG_FILE_COMPACTANDREINDEX = 0x2b0d,

        CMD_CFG_FILE_MAKEREADONLY = 0x2b0e,

        /// <summary>
        /// Five shutdown values 11030-11034, ordered from NOW to the longest delay.
        /// </summary>
        CMD_CFG_FILE_SHUTDOWN_NOW = 0x2b16,

        CMD_CFG_FILE_SHUTDOWN_30S = 0x2b17,

        CMD_CFG_FILE_SHUTDOWN_1M = 0x2b18,

        CMD_CFG_FILE_SHUTDOWN_2M = 0x2b19,

        CMD_CFG_FILE_SHUTDOWN_5M = 0x2b1a,

        CMD_CFG_FILE_ANALYSE = 0x2b20,

        /// <summary>
        /// 0x2b5c is 11100 for the CMD_CFG_EDIT_ commands.
        /// </summary>
        CMD_CFG_EDIT_SAVEWORKSPACE = 0x2b5c,

        CMD_CFG_EDIT_SAVETABLELAYOUT = 0x2b5d,

        CMD_CFG_EDIT_SAVEALL = 0x2b5e,

        CMD_CFG_EDIT_SAVESELECTVIEW = 0x2b5f,

        CMD_CFG_EDIT_RESTOREALL = 0x2b60,

        CMD_CFG_EDIT_OBJECTPROPS = 0x2b64,

        /// <summary>
        /// Move values keep the order left, right, up, down at 11110-11113, then repeat it for the
        /// 10 variants at 11114-11117; the size commands use the same order 20 higher, e.g. MOVEUP
        /// 11112 + 20 = SIZEUP 11132.
        /// </summary>
        CMD_CFG_EDIT_MOVELEFT = 0x2b66,

        CMD_CFG_EDIT_MOVERIGHT = 0x2b67,

        CMD_CFG_EDIT_MOVEUP = 0x2b68,

        CMD_CFG_EDIT_MOVEDOWN = 0x2b69,

        CMD_CFG_EDIT_MOVELEFT10 = 0x2b6a,

        CMD_CFG_EDIT_MOVERIGHT10 = 0x2b6b,

        CMD_CFG_EDIT_MOVEUP10 = 0x2b6c,

        CMD_CFG_EDIT_MOVEDOWN10 = 0x2b6d,

        CMD_CFG_EDIT_CUT = 0x2b71,

        CMD_CFG_EDIT_COPY = 0x2b72,

        CMD_CFG_EDIT_PASTE = 0x2b73,

        CMD_CFG_EDIT_PASTEINTOMAINFORM = 0x2b74,

        CMD_CFG_EDIT_DELETE = 0x2b75,

        CMD_CFG_EDIT_CLEARCLIPBOARD = 0x2b76,

        /// <summary>
        /// Hidden value 11127, directly after CLEARCLIPBOARD at 11126 and before the size run at
        /// 11130.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFG_EDIT_CLIPBOARD_SEPARATOR = 0x2b77,

        CMD_CFG_EDIT_SIZELEFT = 0x2b7a,

        CMD_CFG_EDIT_SIZERIGHT = 0x2b7b,

        CMD_CFG_EDIT_SIZEUP = 0x2b7c,

        CMD_CFG_EDIT_SIZEDOWN = 0x2b7d,

        CMD_CFG_EDIT_SIZELEFT10 = 0x2b7e,

        CMD_CFG_EDIT_SIZERIGHT10 = 0x2b7f,

        CMD_CFG_EDIT_SIZEUP10 = 0x2b80,

        CMD_CFG_EDIT_SIZEDOWN10 = 0x2b81,

        /// <summary>
        /// 0x2bc0 is 11200; the controls group starts at 11300 and the app group at 11400.
        /// </summary>
        CMD_CFG_VIEW_REFRESH = 0x2bc0,

        CMD_CFG_CONTROLS_GRID = 0x2c24,

        CMD_CFG_CONTROLS_LEFT = 0x2c25,

        CMD_CFG_CONTROLS_RIGHT = 0x2c26,

        CMD_CFG_CONTROLS_TOP = 0x2c27,

        CMD_CFG_CONTROLS_BOTTOM = 0x2c28,

        CMD_CFG_CONTROLS_SAMEWIDTH = 0x2c29,

        CMD_CFG_CONTROLS_SAMEHEIGHT = 0x2c2a,

        CMD_CFG_APP_APPLICATION = 0x2c88,

        CMD_CFG_APP_WORKSPACEGROUPS = 0x2c89,

        CMD_CFG_APP_WORKSPACES = 0x2c8a,

        CMD_CFG_APP_WORKSPACECOLUMNS = 0x2c8b,

        CMD_CFG_APP_WORKSPACEFRAMES = 0x2c8c,

        CMD_CFG_APP_TABLELAYOUTS = 0x2c8d,

        CMD_CFG_APP_FORMCONTROLS = 0x2c8e,

        CMD_CFG_APP_LISTCOLUMNS = 0x2c8f,

        CMD_CFG_APP_DEFAULTFONTS = 0x2c90,

        CMD_CFG_APP_USERMACROS = 0x2c91,

        CMD_CFG_APP_IMAGELISTS = 0x2c92,

        CMD_CFG_APP_FONTS = 0x2c93,

        /// <summary>
        /// 0x2cec is 11500; the database group runs 11500-11518 without gaps.
        /// </summary>
        CMD_CFG_DB_DATABASE = 0x2cec,

        CMD_CFG_DB_PARSER = 0x2ced,

        CMD_CFG_DB_COREFUNCTIONS = 0x2cee,

        CMD_CFG_DB_CUSTOMFUNCTIONS = 0x2cef,

        CMD_CFG_DB_PERSISTVARS = 0x2cf0,

        CMD_CFG_DB_USERS = 0x2cf1,

        CMD_CFG_DB_PERMISSIONS = 0x2cf2,

        CMD_CFG_DB_SESSIONS = 0x2cf3,

        CMD_CFG_DB_TABLES = 0x2cf4,

        CMD_CFG_DB_FIELDS = 0x2cf5,

        CMD_CFG_DB_INDEXES = 0x2cf6,

        CMD_CFG_DB_USERMARKEXPRESSIONS = 0x2cf7,

        CMD_CFG_DB_USERMARKS = 0x2cf8,

        CMD_CFG_DB_SUMEXPRESSIONS = 0x2cf9,

        CMD_CFG_DB_RELATIONS = 0x2cfa,

        CMD_CFG_DB_MASTERRELATIONS = 0x2cfb,

        CMD_CFG_DB_DETAILRELATIONS = 0x2cfc,

        CMD_CFG_DB_TENANTS = 0x2cfd,

        CMD_CFG_DB_LICENSES = 0x2cfe,

        /// <summary>
        /// 0x2d1e is 11550, a single value between the database group and the records group at
        /// 11600.
        /// </summary>
        CMD_CFG_MAKESQLSTRUCTURECONSISTENT = 0x2d1e,

        CMD_CFG_RECORDS_REPLACE = 0x2d50,

        CMD_CFG_RECORDS_DELETE = 0x2d51,

        /// <summary>
        /// 0x2db4 is 11700; the EXTRA group has holes, reaching 11710, 11720-11724 and finally
        /// USEMODE at 11740.
        /// </summary>
        CMD_CFG_EXTRA_EXPREDIT = 0x2db4,

        CMD_CFG_EXTRA_VBAIDE = 0x2dbe,

        CMD_CFG_EXTRA_ADMINTOOLS = 0x2dc8,

        CMD_CFG_EXTRA_DATABASESETTINGS = 0x2dc9,

        CMD_CFG_EXTRA_DATABASEDESIGNER = 0x2dca,

        CMD_CFG_EXTRA_DATABASEMAINTENANCE = 0x2dcb,

        CMD_CFG_EXTRA_DATAMAINTENANCE = 0x2dcc,

        CMD_CFG_EXTRA_USEMODE = 0x2ddc,

        /// <summary>
        /// 0x2ee0 is 12000, start of the CMD_CTX_DOC_ commands.
        /// </summary>
        CMD_CTX_DOC_CREATEDOCFROMTEMPLATE = 0x2ee0,

        CMD_CTX_DOC_CREATEDOC = 0x2ee3,

        CMD_CTX_DOC_COPYDOC = 0x2ee4,

        CMD_CTX_DOC_MOVEDOC = 0x2ee5,

        CMD_CTX_DOC_CREATEDOCFROMCLIPBOARD = 0x2ee6,

        CMD_CTX_DOC_LINKDOC = 0x2ee6,

        CMD_CTX_DOC_CREATELINKFROMTEMPLATE = 0x2eea,

        CMD_CTX_DOC_CREATEFILELINK = 0x2eee,

        CMD_CTX_DOC_CREATEURLLINK = 0x2eef,

        CMD_CTX_DOC_CREATEDIRECTORYLINK = 0x2ef0,

        CMD_CTX_DOC_OPEN = 0x2ef3,

        CMD_CTX_DOC_SAVEANDCLOSE = 0x2ef4,

        CMD_CTX_DOC_CLOSE = 0x2ef5,

        CMD_CTX_DOC_DELETE = 0x2ef6,

        CMD_CTX_DOC_DELETELINK = 0x2ef7,

        CMD_CTX_DOC_PROPS = 0x2ef9,

        CMD_CTX_DOC_SAVEAS = 0x2efa,

        CMD_CTX_DOC_SAVEASSHORTCUT = 0x2efb,

        CMD_CTX_DOC_PRINT = 0x2efe,

        CMD_CTX_DOC_SEND = 0x2eff,

        CMD_CTX_DOC_FAX = 0x2f00,

        CMD_CTX_DOC_SIGN = 0x2f01,

        /// <summary>
        /// Three hidden single values at 12035-12037, each named like one of the runs below; they
        /// lie outside those runs, which begin at 12040.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_OWNER_DUMMY = 0x2f03,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_READPERMISSION_DUMMY = 0x2f04,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_WRITEPERMISSION_DUMMY = 0x2f05,

        /// <summary>
        /// Four runs 60 apart: VERB 12040-12100, OWNER 12100-12160, READPERMISSION 12160-12220,
        /// WRITEPERMISSION 12220-12280, with no names for the values inside them.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_VERB_FIRST = 0x2f08,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_VERB_LAST = 0x2f44,

        /// <summary>
        /// Same number as CMD_CTX_DOC_VERB_LAST, and the same overlap occurs at 12160 and 12220; a
        /// test with both ends inclusive matches such a value for two runs, while FIRST &lt;= v
        /// &lt; LAST keeps each run at 60 values.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_OWNER_FIRST = 0x2f44,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_OWNER_LAST = 0x2f80,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_READPERMISSION_FIRST = 0x2f80,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_READPERMISSION_LAST = 0x2fbc,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_WRITEPERMISSION_FIRST = 0x2fbc,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_DOC_WRITEPERMISSION_LAST = 0x2ff8,

        /// <summary>
        /// 0x32c7 is 12999, one below WORKSPACE_1, so a FIRST..LAST test on workspaces does not
        /// include it.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP = 0x32c7,

        /// <summary>
        /// 0x32c8 is 13000; workspace n has the value 12999 + n, e.g. n = 7 gives 13006, which is
        /// WORKSPACE_7.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_1 = 0x32c8,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_2 = 0x32c9,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_3 = 0x32ca,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_4 = 0x32cb,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_5 = 0x32cc,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_6 = 0x32cd,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_7 = 0x32ce,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_8 = 0x32cf,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_9 = 0x32d0,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_10 = 0x32d1,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_11 = 0x32d2,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_12 = 0x32d3,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_13 = 0x32d4,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_14 = 0x32d5,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_15 = 0x32d6,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_16 = 0x32d7,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_17 = 0x32d8,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_18 = 0x32d9,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_19 = 0x32da,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_20 = 0x32db,

        /// <summary>
        /// Here _FIRST and _LAST are aliases of real slots 1 and 20, so both ends belong to the
        /// run: 13000-13019 inclusive holds 20 slots, and slot = v - FIRST + 1.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_FIRST = 0x32c8,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACE_LAST = 0x32db,

        /// <summary>
        /// 13020 and 13021 sit directly above the last slot, so they fall outside the FIRST..LAST
        /// test.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_PREVWORKSPACE = 0x32dc,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_NEXTWORKSPACE = 0x32dd,

        /// <summary>
        /// 0x3502 is 13570; group n is 13569 + n, e.g. n = 12 gives 13581, which is
        /// WORKSPACEGROUP_12.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_1 = 0x3502,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_2 = 0x3503,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_3 = 0x3504,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_4 = 0x3505,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_5 = 0x3506,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_6 = 0x3507,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_7 = 0x3508,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_8 = 0x3509,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_9 = 0x350a,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_10 = 0x350b,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_11 = 0x350c,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_12 = 0x350d,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_13 = 0x350e,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_14 = 0x350f,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_15 = 0x3510,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_16 = 0x3511,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_17 = 0x3512,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_18 = 0x3513,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_19 = 0x3514,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_20 = 0x3515,

        /// <summary>
        /// Both ends inclusive, as with workspaces: 13570-13589 covers all 20 named groups.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_FIRST = 0x3502,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_WORKSPACEGROUP_LAST = 0x3515,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_PREVWORKSPACEGROUP = 0x3516,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_NEXTWORKSPACEGROUP = 0x3517,

        /// <summary>
        /// Only the bounds are named; the 32 values 13600-13631 have no members, so ToString on one
        /// of the inner values returns the bare number.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TABLE_FIRST = 0x3520,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TABLE_LAST = 0x353f,

        /// <summary>
        /// 0x3584 is 13700; index slot n is 13699 + n, e.g. n = 20 gives 13719, which is INDEX_20
        /// and INDEX_LAST.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_1 = 0x3584,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_2 = 0x3585,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_3 = 0x3586,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_4 = 0x3587,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_5 = 0x3588,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_6 = 0x3589,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_7 = 0x358a,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_8 = 0x358b,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_9 = 0x358c,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_10 = 0x358d,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_11 = 0x358e,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_12 = 0x358f,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_13 = 0x3590,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_14 = 0x3591,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_15 = 0x3592,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_16 = 0x3593,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_17 = 0x3594,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_18 = 0x3595,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_19 = 0x3596,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_20 = 0x3597,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_FIRST = 0x3584,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_INDEX_LAST = 0x3597,

        /// <summary>
        /// 128 unnamed values 14000-14127, bounded inclusively by these two markers.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_DEFAULTMACRO_FIRST = 0x36b0,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_DEFAULTMACRO_LAST = 0x372f,

        /// <summary>
        /// 14190 lies above DEFAULTMACRO_LAST, so a FIRST..LAST macro test does not include it.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        RBNGRP_USE_DEFAULTMACROS = 0x376e,

        /// <summary>
        /// The user macro run mirrors the default one 200 higher: 14200-14327, 128 values, with its
        /// RBNGRP value at 14390 = 14190 + 200.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_USERMACRO_FIRST = 0x3778,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_USERMACRO_LAST = 0x37f7,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        RBNGRP_USE_USERMACROS = 0x3836,

        /// <summary>
        /// 100 values 14400-14499, ending just before TENANT_1 at 14500.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_FORMACCELERATOR_FIRST = 0x3840,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_FORMACCELERATOR_LAST = 0x38a3,

        /// <summary>
        /// 0x38a4 is 14500; tenant n is 14499 + n, e.g. n = 3 gives 14502, which is TENANT_3.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_1 = 0x38a4,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_2 = 0x38a5,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_3 = 0x38a6,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_4 = 0x38a7,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_5 = 0x38a8,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_6 = 0x38a9,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_7 = 0x38aa,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_8 = 0x38ab,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_9 = 0x38ac,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_10 = 0x38ad,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_11 = 0x38ae,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_12 = 0x38af,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_13 = 0x38b0,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_14 = 0x38b1,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_15 = 0x38b2,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_16 = 0x38b3,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_17 = 0x38b4,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_18 = 0x38b5,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_19 = 0x38b6,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_20 = 0x38b7,

        /// <summary>
        /// Inclusive bounds 14500-14519, aliases of TENANT_1 and TENANT_20; PREV and NEXT follow at
        /// 14520 and 14521.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_FIRST = 0x38a4,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_TENANT_LAST = 0x38b7,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_PREVTENANT = 0x38b8,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_USE_VIEW_NEXTTENANT = 0x38b9,

        /// <summary>
        /// 100 values 14600-14699; ALL at 14700 and INCLUDENEW at 14701 come after _LAST and so
        /// stay outside the run.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_VIEW_PERMITTEDTENANT_FIRST = 0x3908,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_VIEW_PERMITTEDTENANT_LAST = 0x396b,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_VIEW_PERMITTEDTENANT_ALL = 0x396c,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CTX_VIEW_PERMITTEDTENANT_INCLUDENEW = 0x396d,

        /// <summary>
        /// 0x4e20 is 20000; the CMD_CFE_ commands use 20000-20002, 20100-20108 and 20200-20201, all
        /// hidden.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_FILE_SAVE = 0x4e20,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_FILE_RESTORE = 0x4e21,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_FILE_CLOSE = 0x4e22,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_UNDO = 0x4e84,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_REDO = 0x4e85,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_FIND = 0x4e86,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_FINDAGAIN = 0x4e87,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_REPLACE = 0x4e88,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_INDENT = 0x4e89,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_UNINDENT = 0x4e8a,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_COMMENT = 0x4e8b,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EDIT_UNCOMMENT = 0x4e8c,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EXTRA_EDITEXPRESSION = 0x4ee8,

        [TypeLibVar(TypeLibVarFlags.FHidden)]
        CMD_CFE_EXTRA_EVALEXPRESSION = 0x4ee9,

        // Commands that the task manager's COM class (084) handles and that no value above means:
        // new members, outside the client's blocks.
        ShowApp = 0x7530,
        /// <summary>
        /// 30001 and 30002 continue from ShowApp at 30000; the highest earlier value is 20201, so v
        /// &gt;= 30000 sets these three apart from every other member.
        /// </summary>
        CreateAppointment = 0x7531,
        EditAppointment = 0x7532,
    }
}
