/*
 * Declares the dual COM interface for a native collection of Tenant items whose Parent is a User,
 * with the same shape as the User collection but with the parent and item types swapped.
 */
namespace braraVio.Interop.DbServer
{
	using System.Collections;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	[ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("6BAF5FC2-5FB7-4152-BE9A-04B932A7A5AA")]
	public interface AuthorizingTenants : OrgDbCollection
	{
		[DispId(1610743808)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743808)]
			get;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610809344)]
		new void Refresh();

		[DispId(1610874880)]
		User Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610874880)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// DispId 0 makes this the default member, so late-bound callers reach it by indexing the
		/// object directly; the key travels as a VARIANT, so the compiler accepts a value of any
		/// type here.
		/// </summary>
		[DispId(0)]
		Tenant this[[MarshalAs(UnmanagedType.Struct), In] object varItem]
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>
		/// Because of Optional, C# callers may leave out the argument, and Type.Missing is passed
		/// in its place.
		/// </summary>
		[DispId(1610874882)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		bool IsMember([Optional, MarshalAs(UnmanagedType.Struct), In] object varTenant);
	}
}
