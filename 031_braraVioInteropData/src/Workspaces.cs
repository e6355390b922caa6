/*
 * Exposes the COM collection of Workspace objects with the same layout as WorkspaceGroups. Count
 * and GetEnumerator are redeclared over OrgCollection, and it adds a VARIANT-keyed default
 * indexer, IsItem and IndexOfItem. Unlike WorkspaceGroups.Create, Create here takes only a name
 * and no index.
 */
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.Data;

[Guid("C7DD222C-763C-44C7-95CC-1A0E8CC4FE63")]
[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
[ComImport]
public interface Workspaces : OrgCollection
{
	[DispId(1610743808)]
	new int Count
	{
		[DispId(1610743808)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	/// <summary>
	/// The custom marshaler adapts the server's IEnumVARIANT for DispId -4 into an IEnumerator, so
	/// foreach can walk the collection.
	/// </summary>
	[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(-4)]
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
	/// Default member. The key is marshaled as a VARIANT, and IsItem and IndexOfItem accept the
	/// same key form.
	/// </summary>
	[DispId(0)]
	Workspace this[[In][MarshalAs(UnmanagedType.Struct)] object varItem]
	{
		[DispId(0)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	[DispId(1610809347)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	[return: MarshalAs(UnmanagedType.Interface)]
	Workspace Create([In][MarshalAs(UnmanagedType.BStr)] string bstrName);

	/// <summary>
	/// The active workspace is passed as a VARIANT. Getter and setter share one DispId
	/// and form one COM property.
	/// </summary>
	[DispId(1610809348)]
	Workspace ActiveWorkspace { [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809348)] [return: MarshalAs(UnmanagedType.Interface)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1610809348)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }

	/// <summary>
	/// Takes the same VARIANT key as the indexer. A failed HRESULT raises an exception, since
	/// PreserveSig is not set.
	/// </summary>
	[DispId(1610809350)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	bool IsItem([In][MarshalAs(UnmanagedType.Struct)] object varItem);

	[DispId(1610809351)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	int IndexOfItem([In][MarshalAs(UnmanagedType.Struct)] object varItem);
}
