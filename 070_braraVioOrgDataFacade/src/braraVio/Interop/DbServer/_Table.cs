/*
 * Declares the native database server's COM interface to one table. One group of calls takes an
 * OrgDbNavEnum: GoTop, GoBottom, Skip, Find, FindOid, Write, Insert, Delete and SetFilterPrq.
 * Another group returns Arrays: GetValues, GetValues3, the DefaultRecord indexer and Sum. The rest
 * are properties for permissions, counts and related collections, nearly all of them read-only.
 */
namespace braraVio.Interop.DbServer {
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	/// <summary>
	/// Without an InterfaceType attribute, a ComImport interface is dual and is called through its
	/// vtable, so members must keep their declared order and signatures. TypeIdentifier and the
	/// Guid let this embedded type count as the same type as other copies with that Guid.
	/// </summary>
	[TypeIdentifier, Guid("AAC36741-4782-4029-951A-EAB885745F3B")]
	[ComImport]
	public interface _Table {
		// Methods
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020010)]
		void GoTop([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		/// <summary>
		/// Delete takes no key, so it acts on the record the table is positioned on. Nav defaults
		/// to ORGDB_NAV_NORMAL here, as in every other method that takes it.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002001A)]
		void Delete([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020011)]
		void GoBottom([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		/// <summary>
		/// Calling Skip() with no arguments passes lRecs = 1 and ORGDB_NAV_NORMAL.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020012)]
		void Skip([In] int lRecs = 1, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		/// <summary>
		/// The field-and-request array is passed by ref, so the server may put a different array
		/// into the caller's variable. Unlike GetValues, this method takes no condition request.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020069)]
		Array GetValues3([In] ref Array ppsaFieldsAndPrqs, [In] int lRecCount, [In] OrgDbGetValuesEnum Options = OrgDbGetValuesEnum.ORGDB_GETVALUES_NORMAL);

		/// <summary>
		/// The key is marshalled as a VARIANT, so any COM-compatible value can be passed, whereas
		/// FindOid takes the oid as a BSTR.
		/// </summary>
		[DispId(0x60020013), MethodImpl(MethodImplOptions.InternalCall)]
		bool Find([In, MarshalAs(UnmanagedType.Struct)] object varKey, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		/// <summary>
		/// get_FilterPrq and set_FilterPrq are the accessors for DispId 0x60020088. The getter
		/// returns a ParserRequest interface, the setter takes a VARIANT, and unlike SetFilterPrq
		/// the setter has no Nav argument.
		/// </summary>
		[DispId(0x60020088), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
		[return: MarshalAs(UnmanagedType.Interface)]
		ParserRequest get_FilterPrq();

		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020088), SpecialName]
		void set_FilterPrq([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);

		/// <summary>
		/// Options and varPrqCondition are optional. Leaving out Options sends
		/// ORGDB_GETVALUES_NORMAL, and leaving out the condition sends Type.Missing, which COM
		/// receives as a missing parameter.
		/// </summary>
		[DispId(0x60020083), MethodImpl(MethodImplOptions.InternalCall)]
		Array GetValues([In] ref Array ppsaFieldsAndPrqs, [In] int lRecCount, [Optional, In, DefaultParameterValue(OrgDbGetValuesEnum.ORGDB_GETVALUES_NORMAL)] OrgDbGetValuesEnum Options, [In, MarshalAs(UnmanagedType.Struct), Optional] object varPrqCondition);

		[DispId(0x60020014), MethodImpl(MethodImplOptions.InternalCall)]
		bool FindOid([In, MarshalAs(UnmanagedType.BStr)] string bstrOid, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		[DispId(0x60020018), MethodImpl(MethodImplOptions.InternalCall)]
		void Write([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		[DispId(0x60020019), MethodImpl(MethodImplOptions.InternalCall)]
		void Insert([In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		/// <summary>
		/// All three request arguments are optional VARIANTs, and the result is a SAFEARRAY of
		/// IDispatch pointers marshalled as SumResult objects.
		/// </summary>
		[DispId(0x60020079), MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(SumResult))]
		Array Sum([In, Optional, MarshalAs(UnmanagedType.Struct)] object varParserRequestSum, [Optional, In, MarshalAs(UnmanagedType.Struct)] object varParserRequestGroupBy, [Optional, In, MarshalAs(UnmanagedType.Struct)] object varParserRequestCondition, [In] OrgDbSumEnum Options = OrgDbSumEnum.ORGDB_SUM_NORMAL);

		[DispId(0x60020087), MethodImpl(MethodImplOptions.InternalCall)]
		void SetFilterPrq([In, MarshalAs(UnmanagedType.Struct)] object varParserRequest, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);

		// Properties
		[DispId(0x60020001)]
		Tables Parent { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020001)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		[DispId(0x60020004)]
		string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)] [return: MarshalAs(UnmanagedType.BStr)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020004)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

		[DispId(0x60020034)]
		bool CanRead { [DispId(0x60020034), MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(0x60020035)]
		bool CanWrite { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020035)] get; }

		[DispId(0x60020058)]
		bool CanDelete { [DispId(0x60020058), MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(0x60020063)]
		bool CanInsert { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020063)] get; }

		/// <summary>
		/// IndexerName gives this indexer the property name DefaultRecord in metadata. Record below
		/// has no getter, so this Array is the shown way to read a whole record.
		/// </summary>
		[IndexerName("DefaultRecord"), DispId(0x6002001C)]
		Array this[[Optional, In] bool bStrict] { [DispId(0x6002001C), MethodImpl(MethodImplOptions.InternalCall)] get; }

		object Record { [DispId(0x6002001D), MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }

		[DispId(0x60020020)]
		string RecordOid { [DispId(0x60020020), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(0x60020020), MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }

		[DispId(0x60020072)]
		bool CanWriteRecord { [DispId(0x60020072), MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(0x60020073)]
		bool CanDeleteRecord { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020073)] get; }

		[DispId(0x6002000A)]
		bool Eof { [DispId(0x6002000A), MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(0x6002005C)]
		RelatedRelations MasterRelations { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002005C)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		[DispId(0x6002005D)]
		RelatedRelations DetailRelations { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002005D)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		[DispId(0x60020007)]
		Fields Fields { [DispId(0x60020007), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		[DispId(0x60020008)]
		Indexes Indexes { [DispId(0x60020008), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		[DispId(0x60020009)]
		int RecCount { [DispId(0x60020009), MethodImpl(MethodImplOptions.InternalCall)] get; }

		[DispId(0x6002000C)]
		Table ActiveMaster { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6002000C)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		[DispId(0x6002001B)]
		Field LastSaveErrorField { [DispId(0x6002001B), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

		[DispId(0x60020053)]
		int VisibleRecCount { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020053)] get; }

		[DispId(0x60020033)]
		Properties Properties { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020033)] [return: MarshalAs(UnmanagedType.Interface)] get; }
	}
}
