/*
 * Declares the dual COM interface for the native collection of BinaryObject items whose Parent is
 * a Database. It adds creation and lookup to the shared collection members, and each call forwards
 * through the COM wrapper.
 */
namespace braraVio.Interop.DbServer
{
	using System.Collections;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	[ComImport, Guid("00373980-192B-4E76-8E56-1BF900F9FD39"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface BinaryObjects : OrgDbCollection
	{
		[DispId(1610743808)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743808)]
			get;
		}

		[DispId(-4)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
		new IEnumerator GetEnumerator();

		[DispId(1610809344)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		new void Refresh();

		[DispId(1610874880)]
		Database Parent
		{
			[DispId(1610874880)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(0)]
		BinaryObject this[[MarshalAs(UnmanagedType.Struct), In] object varItem]
		{
			[DispId(0)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Takes only a name, passed as a BSTR, and returns the new item as a BinaryObject
		/// interface.
		/// </summary>
		[DispId(1610874882)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		BinaryObject Create([In, MarshalAs(UnmanagedType.BStr)] string bstrName);

		/// <summary>
		/// IsItem gives a yes-or-no test and IndexOfItem gives a position, and both take the same
		/// VARIANT key form as the indexer.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610874883)]
		bool IsItem([MarshalAs(UnmanagedType.Struct), In] object varItem);

		[DispId(1610874884)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		int IndexOfItem([MarshalAs(UnmanagedType.Struct), In] object varItem);
	}
}
