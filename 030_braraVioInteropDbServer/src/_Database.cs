/*
 * Declares the hidden dual COM interface of a database object. It covers opening, creating, saving
 * and compacting files, transaction calls keyed by a transaction type, permissions, journal
 * options, SQL conversion and new sessions. The runtime forwards each call through the vtable, so
 * declaration order fixes slot order. No member uses PreserveSig, so a failing HRESULT becomes an
 * exception. Some properties have a getter and setter of different types, or take arguments. C#
 * properties cannot express these, so they are written as SpecialName get_/set_ methods that share
 * one DispId.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
    [ComImport]
    [Guid("C8410554-3416-4E7D-8003-CDBB6EEEFC2F"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public partial interface _Database
    {
        /// <summary>
        /// Both arguments are optional. An omitted Timeout becomes the tick count in
        /// DateTimeConstant, and an omitted bRetainThisSession becomes false. The DateTime is
        /// marshaled as an OLE Automation date.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x60010000)]
        void Shutdown([In, Optional, DateTimeConstant(599264352000000000L)] DateTime Timeout, [In, Optional, DefaultParameterValue(false)] bool bRetainThisSession);
        [DispId(0x60010001)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Drop();
        /// <summary>
        /// BeginRead and EndRead take nothing and return nothing, so a failure on the server is
        /// seen only as a thrown exception.
        /// </summary>
        [DispId(0x60010007)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeginRead();
        [DispId(0x60010008)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void EndRead();
        /// <summary>
        /// This method and the next two are flagged restricted and hidden, so type-library browsers
        /// and scripting hosts skip them. They keep their vtable slots and must stay declared here,
        /// in this order.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x6001000a)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void BeginTransaction1();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x6001000b)]
        void Commit1();
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001000c)]
        void Rollback1();
        /// <summary>
        /// get_ReadPermission and set_ReadPermission share DispId 0x60010026 as the get and put of
        /// one property. The getter returns a Permission interface while the setter takes any
        /// VARIANT, which is why they are separate methods.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60010026)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_ReadPermission();
        [DispId(0x60010026)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_ReadPermission([In, MarshalAs(UnmanagedType.Struct)] object ppPermission);
        /// <summary>
        /// Same get/put split as ReadPermission, under DispId 0x60010028.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010028), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_WritePermission();
        [DispId(0x60010028)]
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_WritePermission([In, MarshalAs(UnmanagedType.Struct)] object ppPermission);
        /// <summary>
        /// varPermission crosses as a VARIANT. The bool result comes back as a VARIANT_BOOL that
        /// the marshaler converts.
        /// </summary>
        [DispId(0x6001002a)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool IsPermitted([In, MarshalAs(UnmanagedType.Struct)] object varPermission);
        [DispId(0x6001002d)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Analyse([In, MarshalAs(UnmanagedType.BStr)] string bstrRootPath);
        /// <summary>
        /// Only bstrPath is required. An omitted varsaTablesToSave arrives as Type.Missing, and the
        /// omitted enum and string take their type defaults. The result is marshaled back as a
        /// Database interface pointer.
        /// </summary>
        [DispId(0x60010037)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        Database SaveAs([In, MarshalAs(UnmanagedType.BStr)] string bstrPath, [In, Optional] OrgDbSaveAsEnum Options, [In, Optional, MarshalAs(UnmanagedType.BStr)] string bstrNewAdminUserName, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varsaTablesToSave);
        /// <summary>
        /// bReindexAllTables has no default, so every caller must choose. It crosses as a
        /// VARIANT_BOOL.
        /// </summary>
        [DispId(0x60010038)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Compact([In] bool bReindexAllTables);
        /// <summary>
        /// Both values come back through out parameters. The path arrives as a BSTR, which the
        /// marshaler copies into a string and frees.
        /// </summary>
        [DispId(0x6001003f)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetJournalOptions([MarshalAs(UnmanagedType.BStr)] out string pbstrJournalPath, out int plJournalSize);
        /// <summary>
        /// Takes the same two values GetJournalOptions returns, path first and then size.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010040)]
        void SetJournalOptions([In, MarshalAs(UnmanagedType.BStr)] string bstrJournalPath, [In] int lJournalSize);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010047)]
        void ClearErrorLog();
        /// <summary>
        /// File name, user name and password cross as BSTRs. Only Options may be omitted, and it
        /// then takes the enum's zero value.
        /// </summary>
        [DispId(0x60010048)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Open([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In, Optional] OrgDbOpenEnum Options);
        /// <summary>
        /// Unlike Open, every argument here is required, including lcid and bstrLicense.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010049)]
        void Create([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In] int lcid, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In, MarshalAs(UnmanagedType.BStr)] string bstrLicense);
        /// <summary>
        /// Takes the template path and the new path, then the same user, password and license
        /// strings as Create.
        /// </summary>
        [DispId(0x6001004a)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void CreateFromTemplate([In, MarshalAs(UnmanagedType.BStr)] string bstrTemplateFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In, MarshalAs(UnmanagedType.BStr)] string bstrLicense);
        /// <summary>
        /// BeginTransaction, Commit and Rollback each take an optional OrgDbTransactionTypesEnum.
        /// An omitted XType is passed as the enum's zero value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001004b)]
        void BeginTransaction([In, Optional] OrgDbTransactionTypesEnum XType);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001004c)]
        void Commit([In, Optional] OrgDbTransactionTypesEnum XType);
        [DispId(0x6001004d)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Rollback([In, Optional] OrgDbTransactionTypesEnum XType);
        /// <summary>
        /// A property that takes an argument, so it is declared as a method. It returns the
        /// Transacting flag for the given XType.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001004e), SpecialName]
        bool get_Transacting([In, Optional] OrgDbTransactionTypesEnum XType);
        /// <summary>
        /// Restricted and hidden like the other methods with the 1 suffix. It returns a Database
        /// interface and keeps its own vtable slot.
        /// </summary>
        [DispId(0x6001004f), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Database NewSession1();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010052), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        void MakeSqlStructureConsistent1();
        [DispId(0x60010054), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ResetFieldSqlNames();
        /// <summary>
        /// Another property that takes an argument. It returns an Access interface for the given
        /// transaction type.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60010057), SpecialName]
        Access get_Access([In, Optional] OrgDbTransactionTypesEnum XType);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001005a)]
        void Close();
        /// <summary>
        /// Options defaults to ORGDB_DISPLAYNAME_NORMAL, so get_DisplayName() sends the same value
        /// as passing that member explicitly. The BSTR result is copied and freed by the marshaler.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001005c), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_DisplayName([In] OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL);
        /// <summary>
        /// Options defaults to ORGDB_NEWSESSION_NORMAL. The result is marshaled back as a Database
        /// interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001005d)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Database NewSession([In] OrgDbNewSessionEnum Options = OrgDbNewSessionEnum.ORGDB_NEWSESSION_NORMAL);
        /// <summary>
        /// The default permissions use the same get/put split as ReadPermission. Each getter
        /// returns Permission and each setter takes a VARIANT, under DispId 0x6001005e for read and
        /// 0x60010060 for write.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001005e), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_DefaultReadPermission();
        [DispId(0x6001005e)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_DefaultReadPermission([In, MarshalAs(UnmanagedType.Struct)] object ppDefaultReadPermission);
        [SpecialName, DispId(0x60010060), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Permission get_DefaultWritePermission();
        [DispId(0x60010060)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        void set_DefaultWritePermission([In, MarshalAs(UnmanagedType.Struct)] object ppDefaultWritePermission);
        /// <summary>
        /// TitlePrq has the same shape with a ParserRequest: it is read as an interface and
        /// assigned as a VARIANT under DispId 0x60010064.
        /// </summary>
        [SpecialName, DispId(0x60010064), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ParserRequest get_TitlePrq();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60010064)]
        void set_TitlePrq([In, MarshalAs(UnmanagedType.Struct)] object ppTitlePrq);
        /// <summary>
        /// The connection string crosses as a BSTR. Nothing is returned, so failure shows only as
        /// an exception.
        /// </summary>
        [DispId(0x6001006b)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ConvertToSql([In, MarshalAs(UnmanagedType.BStr)] string bstrConnectionString);
        [DispId(0x6001006c)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ConvertToKeyStorage();
        /// <summary>
        /// Options defaults to ORGDB_MAKECONSISTENT_DEFAULT. The parameterless
        /// MakeSqlStructureConsistent1 above keeps its own restricted slot.
        /// </summary>
        [DispId(0x6001006d)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void MakeSqlStructureConsistent([In] OrgDbMakeConsistentOptionsEnum Options = OrgDbMakeConsistentOptionsEnum.ORGDB_MAKECONSISTENT_DEFAULT);
        /// <summary>
        /// Type defaults to ORGDB_RECONNECT_ALL when omitted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6001006e)]
        void Reconnect([In] OrgDbReconnectTypesEnum Type = OrgDbReconnectTypesEnum.ORGDB_RECONNECT_ALL);
    }
}
