/*
 * Declares three COM dual interfaces through which managed code drives a database server's tenant
 * collection, its users and a user's saved record marks. No member holds managed logic: the
 * runtime forwards each call to the underlying COM object, either through the vtable or through
 * IDispatch with the given DispId. The objects link to one another. Tenants.Parent yields a
 * Database and its indexer a Tenant. User.Parent yields Users and User.Tenants yields
 * AuthorizingTenants. UserMark.ModificationUser yields a User, so a caller can walk from a mark to
 * the user who last changed it. Strings cross as BSTRs, object parameters as VARIANTs and Array
 * parameters as SAFEARRAYs, and the declarations impose no call order of their own.
 */
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Collections;

namespace braraVio.Interop.DbServer
{
    /// <summary>
    /// The Guid must equal the server's interface ID. Because the interface is dual, vtable
    /// position decides which server function a call reaches, whatever the member is named.
    /// Reordering, inserting or removing members here therefore silently calls the wrong function.
    /// Members shared with OrgDbCollection are declared again in slot order, since the CLR does not
    /// lay out base interface members in this vtable.
    /// </summary>
    [ComImport]
    [Guid("8643F1C4-3038-406D-B39F-A75E935E9ED7")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Tenants : OrgDbCollection
    {
        [DispId(1610743808)]
        int Count
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743808)]
            get;
        }

        /// <summary>
        /// DispId -4 is DISPID_NEWENUM. The custom marshaler wraps the server's IEnumVARIANT in an
        /// IEnumerator so foreach works, and each element arrives as object and must be cast to
        /// Tenant. The new modifier hides the base collection's enumerator, and FRestricted keeps
        /// it out of scripting object browsers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610809344)]
        void Refresh();

        /// <summary>
        /// Returns the owning Database as an interface pointer, letting a caller climb from the
        /// collection to its database.
        /// </summary>
        [DispId(1610874880)]
        Database Parent
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610874880)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// DispId 0 makes this the default member, so late-bound callers can index the collection
        /// directly. The key is wrapped as a VARIANT, and which key types the server accepts is not
        /// fixed by this declaration.
        /// </summary>
        [DispId(0)]
        Tenant this[[MarshalAs(UnmanagedType.Struct)][In] object varItem]
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Hidden and restricted, this takes only a name and has its own DispId, so it stays
        /// callable beside Create.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [DispId(1610874882)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Tenant Create1([MarshalAs(UnmanagedType.BStr)][In] string bstrName);

        /// <summary>
        /// The bool crosses as VARIANT_BOOL, COM's default for bool. This lets a caller test a key
        /// before using the indexer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610874883)]
        bool IsItem([MarshalAs(UnmanagedType.Struct)][In] object varItem);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610874884)]
        int IndexOfItem([MarshalAs(UnmanagedType.Struct)][In] object varItem);

        /// <summary>
        /// The SAFEARRAY is passed by reference, so after the call the caller's variable may refer
        /// to an array the server wrote back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610874885)]
        void SetOrder([In] ref Array ppsaTenants);

        /// <summary>
        /// If bstrName is omitted, the literal string "0" is sent as the name. lIndex travels as a
        /// VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610874886)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Tenant Create([MarshalAs(UnmanagedType.Struct)][In] object lIndex, [MarshalAs(UnmanagedType.BStr)][In] string bstrName = "0");

        /// <summary>
        /// Takes only a name, with no position argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610874887)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Tenant Append([MarshalAs(UnmanagedType.BStr)][In] string bstrName);
    }
    [ComImport]
    [Guid("B1326194-10B5-41A3-B6B6-8F153610964F")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public partial interface User
    {
        /// <summary>
        /// Hidden getter with a DispId distinct from Oid, so the two are separate server calls.
        /// </summary>
        [DispId(1610743808)]
        string _Oid
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FHidden)]
            [DispId(1610743808)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        [DispId(1610743809)]
        Users Parent
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743809)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743810)]
        void Drop();

        /// <summary>
        /// Both passwords travel as BSTRs. A null managed string becomes a null BSTR, and the
        /// server decides how to treat it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743811)]
        void ChangePassword([MarshalAs(UnmanagedType.BStr)][In] string bstrOldPassword, [MarshalAs(UnmanagedType.BStr)][In] string bstrNewPassword);

        [DispId(1610743812)]
        string Name
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743812)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// The getter and setter share one DispId, as a COM propget/propput pair does, and the
        /// setter's value is marshaled as a BSTR.
        /// </summary>
        [DispId(1610743813)]
        string FullName
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743813)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743813)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Reads and writes the enum value directly, as its underlying integer.
        /// </summary>
        [DispId(1610743815)]
        OrgDbAdminRightsEnum AdminRights
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743815)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743815)]
            [param: In]
            set;
        }

        /// <summary>
        /// Both accessors are hidden from type browsers but remain callable from C#.
        /// </summary>
        [DispId(1610743817)]
        bool Active
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FHidden)]
            [DispId(1610743817)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FHidden)]
            [DispId(1610743817)]
            [param: In]
            set;
        }

        [DispId(1610743819)]
        Properties PublicProperties
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743819)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(1610743820)]
        Properties PrivateProperties
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743820)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(1610743821)]
        string DisplayName1
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [DispId(1610743821)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// A restricted, hidden counterpart of the Activity indexer, with its own DispId and no
        /// license argument.
        /// </summary>
        [DispId(1610743822)]
        OrgDbUserActivityEnum Activity1
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [DispId(1610743822)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [DispId(1610743822)]
            [param: In]
            set;
        }

        /// <summary>
        /// IndexerName gives the indexer the metadata name Activity, matching the COM property,
        /// while C# still uses the form user[license]. Get and set share a DispId and both pass the
        /// license as a VARIANT.
        /// </summary>
        [IndexerName("Activity")]
        [DispId(1610743824)]
        OrgDbUserActivityEnum this[[MarshalAs(UnmanagedType.Struct)][Optional][In] object varLicense]
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743824)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743824)]
            [param: In]
            set;
        }

        /// <summary>
        /// SpecialName plus a parameter expresses a COM parameterized property that C# cannot
        /// declare as a named property, so it appears as a method. Omitting the argument asks for
        /// ORGDB_USERACTIVITY_PERMANENT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743826)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ActiveLicenses get_Licenses([In] OrgDbUserActivityEnum Activity = OrgDbUserActivityEnum.ORGDB_USERACTIVITY_PERMANENT);

        /// <summary>
        /// A parameterized property exposed as a method. With no argument, the server receives
        /// ORGDB_DISPLAYNAME_NAMEANDTITLE.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743827)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_DisplayName([In] OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NAMEANDTITLE);

        /// <summary>
        /// A restricted, hidden counterpart of get_Permissions that takes no Type argument.
        /// </summary>
        [DispId(1610743828)]
        GrantedPermissions Permissions1
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [DispId(1610743828)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// A read-write BSTR property, with get and put sharing one DispId.
        /// </summary>
        [DispId(1610743829)]
        string WindowsSID
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743829)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743829)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(1610743831)]
        string WindowsName
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743831)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743831)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// The bool crosses as VARIANT_BOOL.
        /// </summary>
        [DispId(1610743833)]
        bool IsCurrentUser
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743833)]
            get;
        }

        /// <summary>
        /// The permission is passed as a VARIANT, so the declaration does not limit what the caller
        /// may hand in.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743834)]
        bool get_IsPermitted([MarshalAs(UnmanagedType.Struct)][In] object varPermission);

        /// <summary>
        /// With no argument, ORGDB_PERM_MEMBER is sent.
        /// </summary>
        [DispId(1610743835)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        GrantedPermissions get_Permissions([In] OrgDbMemberPermissionsEnum Type = OrgDbMemberPermissionsEnum.ORGDB_PERM_MEMBER);

        [DispId(1610743837)]
        string Comment
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743837)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1610743837)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(1610743839)]
        int ItemIndex
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743839)]
            get;
        }

        /// <summary>
        /// Restricted, and returns PermittedTenants, whereas Tenants below returns
        /// AuthorizingTenants under a different DispId.
        /// </summary>
        [DispId(1610743840)]
        PermittedTenants Tenants1
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            [DispId(1610743840)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(1610743841)]
        AuthorizingTenants Tenants
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743841)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// A read-write int, sent without conversion.
        /// </summary>
        [DispId(1610743842)]
        int PasswordCode
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743842)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743842)]
            [param: In]
            set;
        }

        [DispId(1610743844)]
        string Oid
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743844)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
    }
    /// <summary>
    /// DefaultMember marks MarkedRecords as the default for reflection-based late binding, matching
    /// DispId 0 on its accessor pair. Vtable order rules apply here as they do for Tenants.
    /// </summary>
    [ComImport]
    [Guid("FEC26177-16E4-417E-82F7-CE26812B21D9")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [DefaultMember("MarkedRecords")]
    public interface UserMark
    {
        /// <summary>
        /// Returns the owning UserMarks collection.
        /// </summary>
        [DispId(1610743808)]
        UserMarks Parent
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743808)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743809)]
        void Drop();

        [DispId(1610743810)]
        string Title
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743810)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743810)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// The records come back as a SAFEARRAY. The element type is not fixed by this declaration,
        /// so callers must inspect or cast the elements.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0)]
        Array get_MarkedRecords();

        /// <summary>
        /// Shares DispId 0 with the getter. The array goes by reference, so the server may write
        /// back into the caller's variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(0)]
        void set_MarkedRecords([In] ref Array ppsaMarkedRecords);

        /// <summary>
        /// A restricted BSTR form of the marked records, with its own DispId, separate from the
        /// array form.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743814)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        string get__MarkedRecords();

        /// <summary>
        /// The restricted setter paired with get__MarkedRecords, under the next DispId rather than
        /// a shared one.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743815)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        void put__MarkedRecords([MarshalAs(UnmanagedType.BStr)][In] string bstrMarkedRecords);

        /// <summary>
        /// Both arguments are optional. Omitted, they send ORGDB_USERMARKS_NORMAL and
        /// ORGDB_NAV_NORMAL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743816)]
        void Load([In] OrgDbUserMarksEnum Options = OrgDbUserMarksEnum.ORGDB_USERMARKS_NORMAL, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

        /// <summary>
        /// When Options is omitted, ORGDB_USERMARKS_NORMAL is sent.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743817)]
        void Save([In] OrgDbUserMarksEnum Options = OrgDbUserMarksEnum.ORGDB_USERMARKS_NORMAL);

        /// <summary>
        /// DateTime crosses as a COM DATE, the default marshaling for DateTime.
        /// </summary>
        [DispId(1610743818)]
        DateTime ModificationTime
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743818)]
            get;
        }

        /// <summary>
        /// Returns the user recorded as the last modifier, which is navigable like any User.
        /// </summary>
        [DispId(1610743819)]
        User ModificationUser
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743819)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// The getter returns a ParserRequest interface while the setter takes a VARIANT. The
        /// accessor types differ, so they are declared as a method pair sharing one DispId rather
        /// than as a C# property.
        /// </summary>
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743820)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_TitlePrq();

        /// <summary>
        /// Any managed value is wrapped as a VARIANT, and the declaration does not check that it is
        /// a ParserRequest.
        /// </summary>
        [SpecialName]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743820)]
        void set_TitlePrq([MarshalAs(UnmanagedType.Struct)][In] object ppTitlePrq);

        [DispId(1610743822)]
        string StaticTitle
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743822)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743822)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(1610743824)]
        Properties Properties
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743824)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Both accessors are restricted and hidden yet callable from C#, and they share one
        /// DispId.
        /// </summary>
        [DispId(1610743825)]
        string Comment
        {
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [DispId(1610743825)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1610743825)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(1610743827)]
        int ItemIndex
        {
            [DispId(1610743827)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }
}
