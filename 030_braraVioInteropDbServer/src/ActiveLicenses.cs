/*
 * Declares the dual COM interface for reaching a native collection of License items whose Parent
 * is a User. Every member is an InternalCall stub, so each call crosses the runtime callable
 * wrapper into the native object and no managed code runs. Because the interface is ComImport,
 * member order fixes the vtable slots, and reordering members would send calls to the wrong native
 * method.
 */
namespace braraVio.Interop.DbServer
{
	using System.Collections;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	[ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("B901B069-9A2C-4469-B268-1EFB8E26B19C")]
	public interface ActiveLicenses : OrgDbCollection
	{
		[DispId(1610743808)]
		int Count
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743808)]
			get;
		}

		/// <summary>
		/// DispId -4 is the standard enumerator slot, so foreach works on this collection; the
		/// custom marshaler turns the returned IEnumVARIANT into an IEnumerator.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(-4)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		new IEnumerator GetEnumerator();

		[DispId(1610809344)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		new void Refresh();

		[DispId(1610874880)]
		User Parent
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610874880)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(0)]
		License this[[MarshalAs(UnmanagedType.Struct), In] object varItem]
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		[DispId(1610874882)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Add([MarshalAs(UnmanagedType.Struct), In] object varLicense);

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610874883)]
		void Remove([MarshalAs(UnmanagedType.Struct), In] object varLicense);

		[DispId(1610874884)]
		OrgDbUserActivityEnum Activity
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610874884)]
			get;
		}

		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610874885)]
		bool IsMember([MarshalAs(UnmanagedType.Struct), In] object varLicense);
	}
}
