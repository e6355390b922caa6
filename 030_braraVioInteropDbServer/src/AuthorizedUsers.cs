/*
 * Declares the dual COM interface for a native collection of User items whose Parent is a Tenant.
 * Items are read by count, through the enumerator or through the DispId 0 indexer, and each call
 * goes straight through the COM wrapper to the native object.
 */
namespace braraVio.Interop.DbServer
{
	using System.Collections;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	[ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("1374E767-F240-4480-AF61-EC45DEDD4906")]
	public interface AuthorizedUsers : OrgDbCollection
	{
		[DispId(1610743808)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743808)]
			get;
		}

		/// <summary>
		/// These members are redeclared with new because a ComImport interface does not lay out its
		/// base interface's slots itself, so they must stay first and in this order.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809344)]
		new void Refresh();

		[DispId(1610874880)]
		Tenant Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610874880)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(0)]
		User this[[MarshalAs(UnmanagedType.Struct), In] object varItem]
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610874882)]
		bool IsMember([Optional, MarshalAs(UnmanagedType.Struct), In] object varUser);
	}
}
