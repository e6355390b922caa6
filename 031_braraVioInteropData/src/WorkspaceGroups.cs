/*
 * Exposes the COM collection of WorkspaceGroup objects and redeclares OrgCollection's Count and
 * GetEnumerator with new, so this interface carries its own members for them. The indexer, IsItem
 * and IndexOfItem all take the same VARIANT key. Create and ActiveWorkspaceGroup hand back group
 * interfaces.
 */
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.Data;

[Guid("1E27AF2F-5CA4-4752-9B40-380C3CC4DBF7")]
[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
[ComImport]
public interface WorkspaceGroups : OrgCollection
{
	[DispId(1610743808)]
	new int Count
	{
		[DispId(1610743808)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	/// <summary>
	/// DispId -4 marks the standard enumerator member. The custom marshaler wraps the returned
	/// IEnumVARIANT as an IEnumerator, so foreach works over the groups.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(-4)]
	[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
	[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
	new IEnumerator GetEnumerator();

	[DispId(1610809344)]
	Application Application
	{
		[DispId(1610809344)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	[DispId(1610809345)]
	Application Parent
	{
		[DispId(1610809345)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	/// <summary>
	/// DispId 0 makes this the default member, so dispatch clients can index the collection
	/// directly.
	/// </summary>
	[DispId(0)]
	WorkspaceGroup this[[In][MarshalAs(UnmanagedType.Struct)] object varItem]
	{
		[DispId(0)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[return: MarshalAs(UnmanagedType.Interface)]
		get;
	}

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610809347)]
	[return: MarshalAs(UnmanagedType.Interface)]
	WorkspaceGroup Create([In] int lIndex, [In][MarshalAs(UnmanagedType.BStr)] string bstrName);

	/// <summary>
	/// The setter takes the value as a VARIANT, while the getter returns an interface pointer.
	/// </summary>
	[DispId(1610809348)]
	WorkspaceGroup ActiveWorkspaceGroup { [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809348)] [return: MarshalAs(UnmanagedType.Interface)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809348)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }

	[DispId(1610809350)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	bool IsItem([In][MarshalAs(UnmanagedType.Struct)] object varItem);

	[DispId(1610809351)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	int IndexOfItem([In][MarshalAs(UnmanagedType.Struct)] object varItem);
}
