using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace braraVio.Interop.DbServer {
	/// <summary>
	/// Permissions collection.
	/// </summary>
	[ComImport]
	[Guid("ABED82AC-B0BF-4927-B83E-E91A03B5A5F9")]
	[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface Permissions : OrgDbCollection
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
		Database Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(1610874880)]
			get;
		}

		[DispId(0)]
		Permission this[[MarshalAs(UnmanagedType.Struct)] [In] object varItem]
		{
			[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[DispId(0)]
			get;
		}

		//	Methods
		/// <summary>
		/// Create a new Permission object.
		/// </summary>
		[DispId(1610874882)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		Permission Create([In][MarshalAs(UnmanagedType.BStr)] string bstrName);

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
		[DispId(1610874883)]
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
		[DispId(1610874884)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		int IndexOfItem([In][MarshalAs(UnmanagedType.Struct)] object varItem);
	}

}
