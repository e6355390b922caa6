/*
 * Declares the managed side of a COM type library: integer enums for control kinds, error and
 * status codes, value kinds and display options, plus three imported dual interfaces. Many enum
 * members are aliases that take an earlier member's value, so one number often answers to several
 * names. The interfaces have no bodies; each member is an InternalCall stub that the runtime
 * routes to the COM object by vtable slot or DispId, so member order, DispIds and marshaling
 * attributes must stay as they are. Objects come back as interface references: a SubForm hands out
 * its Properties, FormControls and Font, and a Property points back to its Properties parent.
 */
namespace braraVio.Interop.Data
{
    using System;
    using System.Collections;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Names share values here: 0 is ORGDATA_CONTROL_STATICTEXT, ORGDATA_CONTROL_LABEL and
    /// OrgDataControlTypesEnumOrgLabel at once. Converting 0 to a string therefore yields just one
    /// of these names, and a switch can hold only one case label per value, so compare values
    /// rather than names.
    /// </summary>
    public enum OrgDataControlTypesEnum : int
    {
        ORGDATA_CONTROL_STATICTEXT = 0,
        ORGDATA_CONTROL_DYNAMICTEXT = 1,
        /// <summary>
        /// LABEL and LABEL3D reuse 0 and 1 from the two text kinds above, so a test for
        /// ORGDATA_CONTROL_LABEL is also true for static text.
        /// </summary>
        ORGDATA_CONTROL_LABEL = 0,
        ORGDATA_CONTROL_LABEL3D = 1,
        ORGDATA_CONTROL_FRAME = 2,
        ORGDATA_CONTROL_TEXTBOX = 3,
        ORGDATA_CONTROL_MULTILINETEXTBOX = 4,
        ORGDATA_CONTROL_POPUPTEXTBOX = 5,
        ORGDATA_CONTROL_EURO = 6,
        ORGDATA_CONTROL_CHECKBOX = 7,
        ORGDATA_CONTROL_DATE = 8,
        ORGDATA_CONTROL_TIME = 9,
        ORGDATA_CONTROL_DATEANDTIME = 10,
        ORGDATA_CONTROL_LOOKUPLIST = 11,
        ORGDATA_CONTROL_LOOKUPEDIT = 12,
        ORGDATA_CONTROL_LOOKUPUSERS = 13,
        ORGDATA_CONTROL_RADIOBUTTONS = 14,
        ORGDATA_CONTROL_DOCUMENT = 15,
        ORGDATA_CONTROL_COMMANDBUTTON = 16,
        ORGDATA_CONTROL_ACTIVEX = 17,
        ORGDATA_CONTROL_TABSTRIP = 18,
        ORGDATA_CONTROL_LOOKUPPERMISSIONS = 19,
        /// <summary>
        /// From here on each alias takes its number from an ORGDATA_CONTROL_ member, so renumbering
        /// that member moves every alias that names it.
        /// </summary>
        OrgDataControlTypesEnumOrgLabel = ORGDATA_CONTROL_STATICTEXT,
        OrgDataControlTypesEnumOrgThinLabel = ORGDATA_CONTROL_DYNAMICTEXT,
        OrgDataControlTypesEnumOrgBorder = ORGDATA_CONTROL_FRAME,
        OrgDataControlTypesEnumOrgTextbox = ORGDATA_CONTROL_TEXTBOX,
        OrgDataControlTypesEnumOrgMemo = ORGDATA_CONTROL_MULTILINETEXTBOX,
        OrgDataControlTypesEnumOrgPopupEdit = ORGDATA_CONTROL_POPUPTEXTBOX,
        OrgDataControlTypesEnumOrgCheckbox = ORGDATA_CONTROL_CHECKBOX,
        OrgDataControlTypesEnumOrgDatePicker = ORGDATA_CONTROL_DATE,
        OrgDataControlTypesEnumOrgTimePicker = ORGDATA_CONTROL_TIME,
        OrgDataControlTypesEnumOrgDateTimePicker = ORGDATA_CONTROL_DATEANDTIME,
        OrgDataControlTypesEnumOrgCombobox = ORGDATA_CONTROL_LOOKUPLIST,
        OrgDataControlTypesEnumOrgListBox = ORGDATA_CONTROL_LOOKUPEDIT,
        /// <summary>
        /// The alias names do not track the constant names: OrgBinaryLookupList equals LOOKUPUSERS
        /// (13) and OrgLookupList equals LOOKUPPERMISSIONS (19), so go by the value.
        /// </summary>
        OrgDataControlTypesEnumOrgBinaryLookupList = ORGDATA_CONTROL_LOOKUPUSERS,
        OrgDataControlTypesEnumOrgOptions = ORGDATA_CONTROL_RADIOBUTTONS,
        OrgDataControlTypesEnumForm = ORGDATA_CONTROL_DOCUMENT,
        OrgDataControlTypesEnumOrgCommandButton = ORGDATA_CONTROL_COMMANDBUTTON,
        OrgDataControlTypesEnumOrgActiveXCtrl = ORGDATA_CONTROL_ACTIVEX,
        OrgDataControlTypesEnumOrgTabstrip = ORGDATA_CONTROL_TABSTRIP,
        OrgDataControlTypesEnumOrgLookupList = ORGDATA_CONTROL_LOOKUPPERMISSIONS,
        /// <summary>
        /// A third set of aliases follows. orgDataControlTypeListbox and OrgListBox both equal
        /// LOOKUPEDIT (12), and both combobox names equal LOOKUPLIST (11).
        /// </summary>
        orgDataControlTypeText = ORGDATA_CONTROL_TEXTBOX,
        orgDataControlTypeButton = ORGDATA_CONTROL_COMMANDBUTTON,
        orgDataControlTypeDate = ORGDATA_CONTROL_DATE,
        orgDataControlTypeTime = ORGDATA_CONTROL_TIME,
        orgDataControlTypeRadioButton = ORGDATA_CONTROL_RADIOBUTTONS,
        orgDataControlTypeListbox = ORGDATA_CONTROL_LOOKUPEDIT,
        orgDataControlTypeCombobox = ORGDATA_CONTROL_LOOKUPLIST,
        orgDataControlTypeCurrency = ORGDATA_CONTROL_EURO,
        orgDataControlTypeForm = ORGDATA_CONTROL_DOCUMENT,
        // A value that no existing member has; 103 uses it (a rich text box, exported as a text box).
        OrgDataControlTypesEnumOrgRichTextbox = 20,
        /// <summary>
        /// The image name shares 17 with ACTIVEX, so an image and an ActiveX control cannot be told
        /// apart by this value alone.
        /// </summary>
        orgDataControlTypeImage = ORGDATA_CONTROL_ACTIVEX,
        // Values that no existing member has; 055 uses them (a number box, a macro function button,
        // a button bar of an image list, an address block and a progress bar).
        orgDataControlTypeNumber = 21,
        orgDataControlTypeFunction = 22,
        orgDataControlTypeImageList = 23,
        orgDataControlTypeAdress = 24,
        orgDataControlTypeProgress = 25,
    }

    /// <summary>
    /// The E_ members are negative, which under the HRESULT rule means the high bit is set and the
    /// call failed. The four S_ members are positive, so those calls succeeded with a status. A
    /// COMException's ErrorCode can be cast to this enum for comparison.
    /// </summary>
    public enum OrgDataErrorEnum : int
    {
        /// <summary>
        /// USERABORT (-2147217331) lies below ORGDATA_E_BASE (-2147213312), so a range test from
        /// BASE to LAST does not count it.
        /// </summary>
        ORGDATA_E_USERABORT = -2147217331,
        /// <summary>
        /// BASE and LAST are hidden from the type library; they mark the bounds of the error block
        /// rather than naming errors of their own.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        ORGDATA_E_BASE = -2147213312,
        /// <summary>
        /// NOTCONNECTED has the same value as BASE, so the name printed for -2147213312 may be
        /// either one.
        /// </summary>
        ORGDATA_E_NOTCONNECTED = -2147213312,
        ORGDATA_E_INVALIDSERVERVERSION = -2147213311,
        ORGDATA_E_NOLANGUAGERESOURCES = -2147213310,
        ORGDATA_E_NOERRORTEXTS = -2147213309,
        ORGDATA_E_CANTCREATEWINDOW = -2147213308,
        ORGDATA_E_CANTCREATEFONT = -2147213306,
        ORGDATA_E_CANTCREATETIMER = -2147213305,
        ORGDATA_E_VBAINIT = -2147213304,
        ORGDATA_E_ADDONLICENSEMISSING = -2147213303,
        ORGDATA_E_ADDONLICENSELOGON = -2147213302,
        ORGDATA_E_BADOBJECT = -2147213301,
        ORGDATA_E_FILENOTFOUND = -2147213296,
        ORGDATA_E_NODATABASE = -2147213292,
        ORGDATA_E_ALREADYUSINGDATABASE = -2147213291,
        ORGDATA_E_STANDALONE = -2147213288,
        ORGDATA_E_EXTERNALDATABASE = -2147213287,
        ORGDATA_E_NOUSEMODE = -2147213280,
        ORGDATA_E_NOCFGMODE = -2147213279,
        ORGDATA_E_CFGMODENOTENABLED = -2147213276,
        ORGDATA_E_CANTWRITEAPPDATA = -2147213274,
        ORGDATA_E_CANTDELETEOBJECT = -2147213264,
        ORGDATA_E_CANTRENAMEOBJECT = -2147213263,
        ORGDATA_E_LICENSEFEATUREMISSING = -2147213255,
        ORGDATA_E_OBJECTNOTFOUND = -2147213248,
        ORGDATA_E_NOREADPERMISSION = -2147213232,
        ORGDATA_E_NOWRITEPERMISSION = -2147213231,
        ORGDATA_E_DUPNAME = -2147213230,
        ORGDATA_E_DUPREF = -2147213229,
        ORGDATA_E_INVALIDNAME = -2147213228,
        ORGDATA_E_INVALIDVARTYPE = -2147213227,
        ORGDATA_E_TOOMANYOBJECTS = -2147213226,
        ORGDATA_E_NOADMINRIGHTS = -2147213224,
        ORGDATA_E_BINDATANOTFOUND = -2147213200,
        ORGDATA_E_WORKSPACEGROUPNOTAVAILABLE = -2147213181,
        ORGDATA_E_WORKSPACENOTAVAILABLE = -2147213180,
        ORGDATA_E_SUBFORMNOTAVAILABLE = -2147213179,
        ORGDATA_E_COMMANDNOTAVAILABLE = -2147213178,
        ORGDATA_E_CANTLOADICON = -2147213168,
        ORGDATA_E_CANTCREATEICON = -2147213167,
        ORGDATA_E_CANTWRITEICON = -2147213166,
        ORGDATA_E_NOICON = -2147213165,
        ORGDATA_E_DUPTABLEINWORKSPACE = -2147213152,
        ORGDATA_E_FRAMEHASCOLUMNS = -2147213151,
        ORGDATA_E_FRAMEHASTABLELAYOUT = -2147213150,
        ORGDATA_E_CONTROLPROPNOTSUPPORTED = -2147213136,
        ORGDATA_E_DUPFIELDINFORM = -2147213135,
        ORGDATA_E_NOTABLEINLAYOUT = -2147213134,
        ORGDATA_E_BADFIELDTYPE = -2147213133,
        ORGDATA_E_NESTEDSUBFORMS = -2147213132,
        ORGDATA_E_BADPERSISTVARTYPE = -2147213131,
        ORGDATA_E_CANTACTIVATETABLE = -2147213056,
        ORGDATA_E_CANTACTIVATEWORKSPACE = -2147213040,
        ORGDATA_E_ACTIVATINGOTHERWORKSPACE = -2147213039,
        ORGDATA_E_FORMCONTROLNOACCESS = -2147213024,
        ORGDATA_E_NOPROGID = -2147213023,
        ORGDATA_E_TABLELAYOUTNOACCESS = -2147213022,
        ORGDATA_E_NOVBA = -2147212800,
        ORGDATA_E_CANTWRITEVBADATA = -2147212798,
        ORGDATA_E_VBADIRTY = -2147212797,
        ORGDATA_E_INVALIDVBANAME = -2147212796,
        ORGDATA_E_VBARUNNING = -2147212794,
        ORGDATA_E_VBADEBUGGING = -2147212793,
        /// <summary>
        /// LAST is -2147212792, one above VBADEBUGGING (-2147212793), so a code c lies in the block
        /// when BASE &lt;= c &lt; LAST.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        ORGDATA_E_LAST = -2147212792,
        /// <summary>
        /// The success codes are 270337, 270338, 270340 and 270368: they do not form a dense run,
        /// so each must be tested on its own.
        /// </summary>
        ORGDATA_S_CHANGED = 270337,
        ORGDATA_S_UNCHANGED = 270338,
        ORGDATA_S_PARTIALSUCCESS = 270340,
        ORGDATA_S_NOP = 270368,
    }

    /// <summary>
    /// The first six numbers equal the COM VARIANT type codes VT_EMPTY, VT_I4, VT_R8, VT_DATE,
    /// VT_BSTR and VT_BOOL, so they can be compared with System.Runtime.InteropServices.VarEnum
    /// values directly.
    /// </summary>
    public enum OrgDataFormControlVarTypesEnum : int
    {
        ORGDATA_FORMCONTROLVARTYPE_EMPTY = 0,
        /// <summary>
        /// LONG is 3, a 32-bit integer in VARIANT terms, which corresponds to C# int and not to
        /// long.
        /// </summary>
        ORGDATA_FORMCONTROLVARTYPE_LONG = 3,
        ORGDATA_FORMCONTROLVARTYPE_DOUBLE = 5,
        ORGDATA_FORMCONTROLVARTYPE_DATE = 7,
        ORGDATA_FORMCONTROLVARTYPE_BSTR = 8,
        ORGDATA_FORMCONTROLVARTYPE_BOOL = 11,
        ORGDATA_FORMCONTROLVARTYPE_DOCUMENT = 13,
    }

    /// <summary>
    /// ICON (1) is the only format declared; 0 has no name, so default(OrgDataGraphicsFormatEnum)
    /// prints as "0".
    /// </summary>
    public enum OrgDataGraphicsFormatEnum : int
    {
        ORGDATA_GRAPHICS_ICON = 1,
    }

    /// <summary>
    /// USE is 1 and CFG is 2, so the default value 0 is neither mode; orgDataModeDesign is another
    /// name for CFG.
    /// </summary>
    public enum OrgDataModeEnum : int
    {
        ORGDATA_MODE_USE = 1,
        ORGDATA_MODE_CFG = 2,
        orgDataModeDesign = ORGDATA_MODE_CFG,
    }

    public enum OrgDataSelectViewOptionsEnum : int
    {
        ORGDATA_SELVIEW_DEFAULT = 0,
        ORGDATA_SELVIEW_SMALLICONS = 1,
        ORGDATA_SELVIEW_LARGEICONS = 2,
    }

    /// <summary>
    /// The enum has no [Flags] attribute, so a value such as 3 has no name and prints as "3".
    /// </summary>
    public enum OrgDataSetControlValueOptionsEnum : int
    {
        ORGDATA_SETCONTROLVALUE_NORMAL = 0,
        ORGDATA_SETCONTROLVALUE_CLEAN = 1,
        ORGDATA_SETCONTROLVALUE_NOACTIVATE = 2,
    }

    public enum OrgDataShowMessageEnum : int
    {
        ORGDATA_SHOWMESSAGE_DEFAULT = 0,
        ORGDATA_SHOWMESSAGE_OK = 1,
    }

    /// <summary>
    /// Values 0 to 4 are the ORGDATA_STRETCH_ constants and 5 to 8 continue the run without
    /// aliases, so each value from 0 to 8 has exactly one name.
    /// </summary>
    public enum OrgDataStretchModeEnum : int
    {
        ORGDATA_STRETCH_DEFAULT = 0,
        ORGDATA_STRETCH_CENTER = 1,
        ORGDATA_STRETCH_FIT = 2,
        ORGDATA_STRETCH_SHRINK = 3,
        ORGDATA_STRETCH_FULLSIZE = 4,
        // Values that no existing member has; 103 maps them to the design model's stretch modes.
        orgDataStretchModeRepeat = 5,
        orgDataStretchModeWordWrap = 6,
        orgDataStretchModeResetFixed = 7,
        orgDataStretchModeResetToOriginalSize = 8,
    }

    /// <summary>
    /// As in the selection view, message and stretch enums, 0 is the default option.
    /// </summary>
    public enum OrgDataTableLayoutOptionsEnum : int
    {
        ORGDATA_TABLELAYOUT_DEFAULT = 0,
        ORGDATA_TABLELAYOUT_LISTONTOP = 1,
        ORGDATA_TABLELAYOUT_UNBOUND = 2,
    }

    /// <summary>
    /// Six numbers are used, -1 to 4, under many names. Group, Tabs, Workspace, Detail, Columns and
    /// StaticColumns all equal COLUMNS (2), so a check for orgDataWorkspaceFrameTypeDetail also
    /// matches a plain group frame.
    /// </summary>
    public enum OrgDataWorkspaceFrameTypesEnum : int
    {
        ORGDATA_WSFTYPE_EMPTY = 0,
        ORGDATA_WSFTYPE_TABLELAYOUT = 1,
        ORGDATA_WSFTYPE_COLUMNS = 2,
        // A value that no existing member has; 035 uses it (the frame of the master table).
        ORGDATA_WSFTYPE_MASTER = 3,
        /// <summary>
        /// Content, table and table layout frames all share TABLELAYOUT (1).
        /// </summary>
        orgDataWorkspaceFrameTableLayout = ORGDATA_WSFTYPE_TABLELAYOUT,
        orgDataWsFrameTableLayout = ORGDATA_WSFTYPE_TABLELAYOUT,
        OrgDataWorkspaceFrameTypeContent = ORGDATA_WSFTYPE_TABLELAYOUT,
        orgDataWorkspaceFrameGroup = ORGDATA_WSFTYPE_COLUMNS,
        orgDataWsFrameTabs = ORGDATA_WSFTYPE_COLUMNS,
        OrgDataWorkspaceFrameTypeWorkspace = ORGDATA_WSFTYPE_COLUMNS,
        orgDataWorkspaceFrameTypeDetail = ORGDATA_WSFTYPE_COLUMNS,
        orgDataWorkspaceFrameTypeTable = ORGDATA_WSFTYPE_TABLELAYOUT,
        orgDataWorkspaceFrameTypeTableLayout = ORGDATA_WSFTYPE_TABLELAYOUT,
        orgDataWorkspaceFrameTypeColumns = ORGDATA_WSFTYPE_COLUMNS,
        orgDataWorkspaceFrameTypeMaster = ORGDATA_WSFTYPE_MASTER,
        // A value that no existing member has; 103 uses it beside orgDataWorkspaceFrameGroup (a frame
        // of tabs whose columns are nested).
        orgDataWorkspaceFrameTabGroup = 4,
        orgDataWorkspaceFrameTypeStaticColumns = ORGDATA_WSFTYPE_COLUMNS,
        // A value that no existing member has; 055 tests for it (a frame of a type it does not know).
        orgDataWorkspaceFrameTypeUnknown = -1,
    }

    /// <summary>
    /// Instances come only from the COM server, since the interface is ComImport with a fixed Guid.
    /// Because calls go by slot, members must keep this order.
    /// </summary>
    [ComImport]
    [Guid("C70C4881-5BFC-4AB7-AEF5-28FF167F800B")]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface OrgDbCollection : OrgCollection
    {
        [DispId(1610743808)]
        int Count
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743808)]
            get;
        }

        /// <summary>
        /// DispId -4 is the standard id for a new enumerator. The custom marshaler wraps the
        /// returned IEnumVARIANT as an IEnumerator, so foreach over the collection works, and
        /// FRestricted keeps it out of macro-level use.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FRestricted), MethodImpl(MethodImplOptions.InternalCall), DispId(-4)][return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        /// <summary>
        /// No member uses PreserveSig, so a failing HRESULT from Refresh or any other call here is
        /// thrown as a COMException rather than returned.
        /// </summary>
        [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall)]
        void Refresh();
    }

    /// <summary>
    /// DefaultMember("Value"), together with DispId(0) on Value, makes Value the default property,
    /// so late-bound code that reads the object itself gets Value.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("8625DEA7-F6EF-45BB-8AAC-29899E80BF39"), DefaultMember("Value")]
    [ComImport]
    public interface Property
    {
        [DispId(1610743808)]
        string _Oid
        {
            [return: MarshalAs(UnmanagedType.BStr)][DispId(1610743808), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(1610743809)]
        Properties Parent
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743809)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743810), MethodImpl(MethodImplOptions.InternalCall)]
        void Drop();
        /// <summary>
        /// Name can be set, but the setter is restricted and hidden, so the type library does not
        /// show it.
        /// </summary>
        [DispId(1610743811)]
        string Name
        {
            [return: MarshalAs(UnmanagedType.BStr)][DispId(1610743811), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [param: MarshalAs(UnmanagedType.BStr), In][DispId(1610743811), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            set;
        }
        /// <summary>
        /// Value is marshaled as a VARIANT (UnmanagedType.Struct), so it arrives as object and may
        /// be null for an empty variant, a string, a number, a date or another COM object.
        /// </summary>
        [DispId(0)]
        object Value
        {
            [DispId(0), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Struct)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(0)][param: MarshalAs(UnmanagedType.Struct), In]
            set;
        }
        [DispId(1610743815)]
        string Comment
        {
            // The setter is declared before the getter here. Vtable slots follow declaration
            // order, so swapping them would send calls to the wrong slot.
            [param: MarshalAs(UnmanagedType.BStr), In][MethodImpl(MethodImplOptions.InternalCall), DispId(1610743815), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            set;
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall), DispId(1610743815)][return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(1610743817)]
        int ItemIndex
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743817)]
            get;
        }
    }

    /// <summary>
    /// Several values come as get_/set_ method pairs instead of properties because the getter
    /// returns an interface while the setter takes a VARIANT, and a C# property cannot have two
    /// types.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("6EAB72C9-C3FB-441F-854C-4DDB3F10560B")]
    public interface SubForm
    {
        [DispId(1610743808)]
        string _Oid
        {
            [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(1610743808)][return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
        [DispId(1610743809)]
        Application Application
        {
            [return: MarshalAs(UnmanagedType.Interface)][MethodImpl(MethodImplOptions.InternalCall), DispId(1610743809)]
            get;
        }
        [DispId(1610743810)]
        SubForms Parent
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743810)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// Visible and CanUse are read-only here; no setter is declared for either.
        /// </summary>
        [DispId(1610743811)]
        bool Visible
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743811)]
            get;
        }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743812)]
        void Drop();
        [DispId(1610743813)]
        string Name
        {
            [return: MarshalAs(UnmanagedType.BStr)][DispId(1610743813), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743813), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)][param: MarshalAs(UnmanagedType.BStr), In]
            set;
        }
        [DispId(1610743814)]
        string Title
        {
            [DispId(1610743814), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743814)][param: MarshalAs(UnmanagedType.BStr), In]
            set;
        }
        [DispId(1610743816)]
        FormControls FormControls
        {
            [DispId(1610743816), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743817)]
        bool CanUse
        {
            [DispId(1610743817), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// SpecialName, together with the get_/set_ names and a shared DispId 1610743818, keeps
        /// this pair one Permission property at the COM level.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743818)][return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.Permission get_Permission();
        /// <summary>
        /// The setter takes object marshaled as a VARIANT, so a Permission reference passes as a
        /// VARIANT holding the interface.
        /// </summary>
        [DispId(1610743818), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        void set_Permission([MarshalAs(UnmanagedType.Struct), In] object ppPermission);
        [DispId(1610743820)]
        Properties Properties
        {
            [return: MarshalAs(UnmanagedType.Interface)][DispId(1610743820), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// This is the same getter/setter split as Permission, here for a ParserRequest tied to the
        /// title.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743821)][return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.ParserRequest get_TitlePrq();
        [SpecialName, DispId(1610743821), MethodImpl(MethodImplOptions.InternalCall)]
        void set_TitlePrq([In, MarshalAs(UnmanagedType.Struct)] object ppTitlePrq);
        [DispId(1610743823)]
        string StaticTitle
        {
            [DispId(1610743823), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [param: MarshalAs(UnmanagedType.BStr), In][MethodImpl(MethodImplOptions.InternalCall), DispId(1610743823)]
            set;
        }
        [DispId(1610743826)]
        string Comment
        {
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(1610743826), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)]
            get;
            [param: MarshalAs(UnmanagedType.BStr), In][TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(1610743826), MethodImpl(MethodImplOptions.InternalCall)]
            set;
        }
        [DispId(1610743828)]
        int ItemIndex
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743828)]
            get;
        }
        /// <summary>
        /// The view state follows the same split, with the getter returning a ParserRequest and the
        /// setter taking a VARIANT.
        /// </summary>
        [SpecialName, DispId(1610743829), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.ParserRequest get_ViewStatePrq();
        [SpecialName, DispId(1610743829), MethodImpl(MethodImplOptions.InternalCall)]
        void set_ViewStatePrq([In, MarshalAs(UnmanagedType.Struct)] object ppPrq);
        [DispId(1610743831)]
        bool DefaultFont
        {
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743831)]
            get;
            // The parameter is marked [In] only, so the server's copy is not written back to the
            // caller.
            [DispId(1610743831), MethodImpl(MethodImplOptions.InternalCall)][param: In]
            set;
        }
        [DispId(1610743833)]
        Font Font
        {
            [DispId(1610743833), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// FontPrq uses the same accessor split; the Font property above has no setter, so only
        /// this pair accepts a value.
        /// </summary>
        [SpecialName, DispId(1610743834), MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.ParserRequest get_FontPrq();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(1610743834)]
        void set_FontPrq([In, MarshalAs(UnmanagedType.Struct)] object ppFontPrq);
    }
}
