namespace braraVio.Interop.DbServer
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	
#if !ORGDB_STANDIN
	/// <summary>
	/// The coclass raises events through both a dispatch-only and a dual source interface, so
	/// handlers can be attached through either generated event interface. ClassInterfaceType.None
	/// means callers reach its members only through the implemented interfaces, not through a
	/// generated class interface.
	/// </summary>
	[ComImport, ComSourceInterfaces(typeof(
	braraVio.Interop.DbServer.DatabaseEventsDisp), typeof(
	braraVio.Interop.DbServer.DatabaseEventsDual)), Guid("4D20771F-76D3-4AFB-BE35-2875DB4B2F44"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
	public partial class DatabaseClass : braraVio.Interop.DbServer._Database, Database, braraVio.Interop.DbServer.DatabaseEventsDisp_Event, braraVio.Interop.DbServer.DatabaseEventsDual_Event
	{
		/// <summary>
		/// Every extern member here is bound to the COM object by the runtime. Its DispId is the
		/// contract with the server, so changing an id would invoke a different server method.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020000)]
		public virtual extern void Shutdown([In, Optional, DateTimeConstant(599264352000000000L)] DateTime Timeout, [In] bool bRetainThisSession = false);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020001)]
		public virtual extern void Drop();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020007)]
		public virtual extern void BeginRead();
		
		[DispId(0x60020008), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void EndRead();
		
		/// <summary>
		/// Restricted and hidden members stay out of type library browsers and late-bound
		/// scripting. The numbered variants are kept only so the server's dispatch ids line up.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x6002000a)]
		public virtual extern void BeginTransaction1();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000b), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
		public virtual extern void Commit1();
		
		[TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002000c)]
		public virtual extern void Rollback1();
		
		/// <summary>
		/// Getter and setter share DispId 0x60020026, which makes them the propget and propput
		/// halves of a single COM property. The same pairing applies to the other permission
		/// properties and TitlePrq.
		/// </summary>
		[SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020026)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.Permission get_ReadPermission();
		
		/// <summary>
		/// The value is marshalled as a VARIANT, not an interface pointer, so the server receives
		/// whatever object or value is passed.
		/// </summary>
		[DispId(0x60020026), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_ReadPermission([MarshalAs(UnmanagedType.Struct), In] object ppPermission);
		
		[DispId(0x60020028), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.Permission get_WritePermission();
		
		[SpecialName, DispId(0x60020028), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_WritePermission([In, MarshalAs(UnmanagedType.Struct)] object ppPermission);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002002a)]
		public virtual extern bool IsPermitted([MarshalAs(UnmanagedType.Struct), In] object varPermission);
		
		[DispId(0x6002002d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Analyse([MarshalAs(UnmanagedType.BStr), In] string bstrRootPath);
		
		/// <summary>
		/// An omitted Options marshals as the enum's zero value. varsaTablesToSave travels as a
		/// VARIANT, and when omitted the parameter is passed as a missing VARIANT.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020037)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.Database SaveAs([MarshalAs(UnmanagedType.BStr), In] string bstrPath, [In, Optional] OrgDbSaveAsEnum Options, [MarshalAs(UnmanagedType.BStr), In, Optional] string bstrNewAdminUserName, [Optional, MarshalAs(UnmanagedType.Struct), In] object varsaTablesToSave);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020038)]
		public virtual extern void Compact([In] bool bReindexAllTables);
		
		/// <summary>
		/// Both values come back through out parameters. The path is a BSTR that the marshaller
		/// converts and frees.
		/// </summary>
		[DispId(0x6002003f), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void GetJournalOptions([MarshalAs(UnmanagedType.BStr)] out string pbstrJournalPath, out int plJournalSize);
		
		[DispId(0x60020040), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void SetJournalOptions([MarshalAs(UnmanagedType.BStr), In] string bstrJournalPath, [In] int lJournalSize);
		
		[DispId(0x60020047), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void ClearErrorLog();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020048)]
		public virtual extern void Open([MarshalAs(UnmanagedType.BStr), In] string bstrFileName, [MarshalAs(UnmanagedType.BStr), In] string bstrUserName, [MarshalAs(UnmanagedType.BStr), In] string bstrPassword, [In, Optional] OrgDbOpenEnum Options);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x60020049)]
		public virtual extern void Create([MarshalAs(UnmanagedType.BStr), In] string bstrFileName, [In] int lcid, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In, MarshalAs(UnmanagedType.BStr)] string bstrLicense);

		[DispId(0x6002004a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void CreateFromTemplate([In, MarshalAs(UnmanagedType.BStr)] string bstrTemplateFileName, [MarshalAs(UnmanagedType.BStr), In] string bstrNewFileName, [MarshalAs(UnmanagedType.BStr), In] string bstrUserName, [MarshalAs(UnmanagedType.BStr), In] string bstrPassword, [In, MarshalAs(UnmanagedType.BStr)] string bstrLicense);
		
		/// <summary>
		/// Overloads with a trailing 1 share these names in the type library but use separate
		/// dispatch ids, so each pair is a distinct server entry point.
		/// </summary>
		[DispId(0x6002004b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void BeginTransaction([In, Optional] OrgDbTransactionTypesEnum XType);
		
		[DispId(0x6002004c), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Commit([In, Optional] OrgDbTransactionTypesEnum XType);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002004d)]
		public virtual extern void Rollback([In, Optional] OrgDbTransactionTypesEnum XType);
		
		/// <summary>
		/// This is an indexed property getter that takes the transaction type as its argument. It
		/// has no setter.
		/// </summary>
		[DispId(0x6002004e), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern bool get_Transacting([In, Optional] OrgDbTransactionTypesEnum XType);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(0x6002004f)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.Database NewSession1();
		
		[DispId(0x60020052), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void MakeSqlStructureConsistent1();
		
		[DispId(0x60020054), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void ResetFieldSqlNames();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020057)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.Access get_Access([In, Optional] OrgDbTransactionTypesEnum XType);
		
		[DispId(0x6002005a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Close();
		
		/// <summary>
		/// The default argument is compiled into each call site. Changing it here affects only
		/// callers that are recompiled.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x6002005c)]
		[return: MarshalAs(UnmanagedType.BStr)]
		public virtual extern string get_DisplayName([In] OrgDbDisplayNameEnum Options = OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL);
		
		/// <summary>
		/// Each call returns a new Database interface for a separate session. It does not return
		/// this instance.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002005d)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.Database NewSession([In] OrgDbNewSessionEnum Options = OrgDbNewSessionEnum.ORGDB_NEWSESSION_NORMAL);
		
		[DispId(0x6002005e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.Permission get_DefaultReadPermission();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002005e), SpecialName]
		public virtual extern void set_DefaultReadPermission([In, MarshalAs(UnmanagedType.Struct)] object ppDefaultReadPermission);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(0x60020060)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.Permission get_DefaultWritePermission();
		
		[DispId(0x60020060), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_DefaultWritePermission([MarshalAs(UnmanagedType.Struct), In] object ppDefaultWritePermission);
		
		[DispId(0x60020064), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern braraVio.Interop.DbServer.ParserRequest get_TitlePrq();
		
		[DispId(0x60020064), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void set_TitlePrq([In, MarshalAs(UnmanagedType.Struct)] object ppTitlePrq);
		
		[DispId(0x6002006b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void ConvertToSql([In, MarshalAs(UnmanagedType.BStr)] string bstrConnectionString);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x6002006c)]
		public virtual extern void ConvertToKeyStorage();
		
		[DispId(0x6002006d), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void MakeSqlStructureConsistent([In] OrgDbMakeConsistentOptionsEnum Options = OrgDbMakeConsistentOptionsEnum.ORGDB_MAKECONSISTENT_DEFAULT);
		
		[DispId(0x6002006e), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Reconnect([In] OrgDbReconnectTypesEnum Type = OrgDbReconnectTypesEnum.ORGDB_RECONNECT_ALL);
	}
#endif
	
	/// <summary>
	/// PreserveSig on a dispatch source interface makes the server's Invoke reach handlers
	/// directly, without HRESULT translation. An exception thrown by a handler does not become a
	/// returned failure code.
	/// </summary>
	[ComImport, Guid("AA7E5B39-0775-4914-827C-CBAE2CB6D5D9"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
	public interface DatabaseEventsDisp
	{
		[DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), PreserveSig]
		void Shutdown();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), PreserveSig, DispId(2)]
		void DocumentCreated([In, MarshalAs(UnmanagedType.Interface)] braraVio.Interop.DbServer.Document pDocument);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), PreserveSig, DispId(3)]
		void DocumentOpen([In, MarshalAs(UnmanagedType.Interface)] braraVio.Interop.DbServer.Document pDocument);
		
		[DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), PreserveSig]
		void DocumentClosed([MarshalAs(UnmanagedType.Interface), In] braraVio.Interop.DbServer.Document pDocument);
		
		[PreserveSig, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
		void DocumentVerb([In, MarshalAs(UnmanagedType.Interface)] braraVio.Interop.DbServer.Document pDocument, [In] OrgDbStdVerbsEnum VerbId);
		
		/// <summary>
		/// pbAbort is an out parameter, so every handler must assign it. Returning true asks the
		/// server to abort the operation that is reporting progress.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), PreserveSig, DispId(6)]
		void Progress([In] OrgDbProgressEnum ProgressId, [In] double dblProgress, [In] DateTime TimeRemaining, [In, MarshalAs(UnmanagedType.IDispatch)] object pObject, [In, Out] ref bool pbAbort);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), PreserveSig, DispId(7)]
		void ShutdownWarning(DateTime Timeout);
		
		/// <summary>
		/// pbContinue must be assigned by the handler. lCookie identifies the operation the abort
		/// refers to.
		/// </summary>
		[PreserveSig, DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		void Aborting([In] int hrError, [In] int lCookie, [In, Out] ref bool pbContinue);
		
		[DispId(9), PreserveSig, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		void Error();
		
		[DispId(10), PreserveSig, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		void SqlStructureConsistency();
		
		/// <summary>
		/// hrError carries the HRESULT behind the shutdown. It is passed as a raw int, so failure
		/// codes arrive as negative numbers.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), PreserveSig, DispId(11)]
		void ShutdownEx([In] int hrError);
		
		/// <summary>
		/// This is hidden and restricted like the numbered methods. It differs from Progress only
		/// by the added description string.
		/// </summary>
		[DispId(12), PreserveSig, TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		void Progress2([In] OrgDbProgressEnum ProgressId, [MarshalAs(UnmanagedType.BStr), In] string bstrProgressDescription, [In] double dblProgress, [In] DateTime TimeRemaining, [In, MarshalAs(UnmanagedType.IDispatch)] object pObject, [In, Out] ref bool pbAbort);
	}
	
	/// <summary>
	/// ComVisible(false) keeps these managed delegates out of any exported type library, because
	/// they exist only to back the .NET events. Their signatures must match the source interface
	/// methods exactly, including out parameters, or event wiring fails.
	/// </summary>
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_AbortingEventHandler([In] int hrError, [In] int lCookie, out bool pbContinue);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_DocumentClosedEventHandler([In, MarshalAs(UnmanagedType.Interface)] braraVio.Interop.DbServer.Document pDocument);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_DocumentCreatedEventHandler([In, MarshalAs(UnmanagedType.Interface)] braraVio.Interop.DbServer.Document pDocument);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_DocumentOpenEventHandler([MarshalAs(UnmanagedType.Interface), In] braraVio.Interop.DbServer.Document pDocument);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_DocumentVerbEventHandler([MarshalAs(UnmanagedType.Interface), In] braraVio.Interop.DbServer.Document pDocument, [In] OrgDbStdVerbsEnum VerbId);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_ErrorEventHandler();
	
	/// <summary>
	/// When several handlers are attached, the out value from the last handler invoked is the one
	/// returned to the server.
	/// </summary>
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_Progress2EventHandler([In] OrgDbProgressEnum ProgressId, [MarshalAs(UnmanagedType.BStr), In] string bstrProgressDescription, [In] double dblProgress, [In] DateTime TimeRemaining, [In, MarshalAs(UnmanagedType.IDispatch)] object pObject, out bool pbAbort);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_ProgressEventHandler([In] OrgDbProgressEnum ProgressId, [In] double dblProgress, [In] DateTime TimeRemaining, [In, MarshalAs(UnmanagedType.IDispatch)] object pObject, out bool pbAbort);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_ShutdownEventHandler();
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_ShutdownExEventHandler([In] int hrError);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_ShutdownWarningEventHandler(DateTime Timeout);
	
	[ComVisible(false)]
	public delegate void DatabaseEventsDisp_SqlStructureConsistencyEventHandler();
}
