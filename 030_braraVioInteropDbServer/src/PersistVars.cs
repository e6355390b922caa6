using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace braraVio.Interop.DbServer {
	/// <summary>
	/// PersistVars collection.
	/// </summary>
	[ComImport]
	[Guid("5022B79D-0B98-420D-B43B-98E8133F05F9")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface PersistVars : OrgDbCollection
	{
		//	Properties
		/// <summary>
		/// Number of item objects in the collection.
		/// </summary>
		[DispId(1610743808)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[DispId(1610743808)]
			get;
		}

		/// <summary>
		/// _NewEnum [Restricted]
		/// </summary>
		[DispId(-4)]
		[TypeLibFunc((short)1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", MarshalCookie = "")]
		new System.Collections.IEnumerator GetEnumerator();

		//	Methods
		/// <summary>
		/// Refresh the collection. <em>DATA may be destroyed.</em>
		/// </summary>
		[DispId(1610809344)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		new void Refresh();

		//	Properties
		/// <summary>
		/// Parent object.
		/// </summary>
		[DispId(1610874880)]
		Parser Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(1610874880)]
			get;
		}

		[DispId(0)]
		PersistVar this[[MarshalAs(UnmanagedType.Struct)] [In] object varItem]
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(0)]
			get;
		}

		//	Methods
		/// <summary>
		/// Create a new PersistVar object.
		/// </summary>
		/// <param name="bstrName">
		/// [in]
		/// Name of the new PersistVar object.
		/// </param>
		/// <param name="varValue">
		/// [in]<br />
		/// Enum: Any valid value other than Nothing or&#160;<b>DBNULL</b>.<br />
		/// <br />
		/// Value for the new PersistVar object.
		/// </param>
		/// <returns>
		/// The requested PersistVar object.
		/// </returns>
		[DispId(1610874882)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[TypeLibFunc((short)65)]
		PersistVar Create1(
			[In][MarshalAs(UnmanagedType.BStr)] string bstrName, 
			[MarshalAs(UnmanagedType.Struct)][In]object varValue);

		/// <summary>
		/// Create a new PersistVar object.
		/// </summary>
		/// <param name="bstrName">
		/// [in]
		/// Name of the new PersistVar object.
		/// </param>
		/// <param name="varValue">
		/// [in,optional]<br />
		/// Enum: Any valid value other than Nothing or&#160;<b>DBNULL</b>.<br />
		/// <br />
		/// Value for the new PersistVar object.
		/// </param>
		/// <param name="pTable">
		/// [in,optional]<br />
		/// Type: Table<br />
		/// <br />
		/// Associated variable, must already exist in this collection.
		/// </param>
		/// <param name="pParserRequest">
		/// [in,optional]<br />
		/// Type: ParserRequest<br />
		/// <br />
		/// Associated cache definition, must already exist in this collection.
		/// </param>
		/// <returns>
		/// The requested PersistVar object.
		/// </returns>
		[DispId(1610874883)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[TypeLibFunc((short)65)]
		PersistVar Create2(
			[In][MarshalAs(UnmanagedType.BStr)] string bstrName, 
			[Optional][MarshalAs(UnmanagedType.Struct)][In]object varValue, 
			[Optional][MarshalAs(UnmanagedType.Interface)][In]Table pTable, 
			[Optional][MarshalAs(UnmanagedType.Interface)][In]ParserRequest pParserRequest);

		/// <summary>
		/// Create a new PersistVar object.
		/// </summary>
		/// <param name="bstrName">
		/// [in]
		/// Name of the new PersistVar object.
		/// </param>
		/// <param name="varValue">
		/// [in,optional]<br />
		/// Enum: Any valid value other than Nothing or&#160;<b>DBNULL</b>.<br />
		/// <br />
		/// Value for the new PersistVar object.
		/// </param>
		/// <param name="pTable">
		/// [in,optional]<br />
		/// Type: Table<br />
		/// <br />
		/// Associated variable, must already exist in this collection.
		/// </param>
		/// <param name="varParserRequest">
		/// [in,optional]<br />
		/// Enum: AnsiString, Number or Recordset.<br />
		/// AnsiString:&#160;Name of a valid ParserRequest on this database.<br />
		/// Number: Index of a valid ParserRequest on this database.<br />
		/// Recordset: Current record in the recordset must contain fields<br />
		/// <br />
		/// cacheName, Name or&#160;cache, Cache or&#160;cacheid, cacheId or&#160;cacheID.
		/// </param>
		/// <returns>
		/// The requested PersistVar object.
		/// </returns>
		[DispId(1610874884)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		PersistVar Create(
			[In][MarshalAs(UnmanagedType.BStr)] string bstrName, 
			[Optional][MarshalAs(UnmanagedType.Struct)][In]object varValue,
			[Optional][MarshalAs(UnmanagedType.Interface)][In]Table pTable,
			[Optional][MarshalAs(UnmanagedType.Struct)][In]object varParserRequest);

		/// <summary>
		/// Returns True if varItem is an item in the collection.
		/// </summary>
		/// <param name="varItem">
		/// [in]
		/// Object to test.
		/// </param>
		/// <returns>
		/// True if varItem is an item in the collection.
		/// </returns>
		[DispId(1610874885)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		bool IsItem([In][MarshalAs(UnmanagedType.Struct)] object varItem);

		/// <summary>
		/// Returns the ordinal index of varItem, or¡6 if varItem is not an item in the collection.
		/// </summary>
		/// <param name="varItem">
		/// [in]
		/// Object to locate.
		/// </param>
		/// <returns>
		/// The ordinal index, or¡6.
		/// </returns>
		[DispId(1610874886)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int IndexOfItem([In][MarshalAs(UnmanagedType.Struct)] object varItem);
	}

}
