/*
 * Declares the managed view of a workspace group that lives in a COM server. Every member is
 * InternalCall, so the runtime forwards each call to the COM object and no managed body runs.
 * Strings cross as BSTR and object results as interface pointers. A group links upward through
 * Parent to its WorkspaceGroups collection and Application, and downward through Workspaces. Some
 * members are split into explicit get_/set_ methods whose setters take a VARIANT.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using braraVio.Interop.DbServer;

namespace braraVio.Interop.Data;

/// <summary>
/// ComImport binds casts to this Guid through QueryInterface. For a dual interface the vtable slots
/// follow declaration order, so members must not be reordered or removed.
/// </summary>
[Guid("29C5A316-505A-4408-BDDD-DAE0974DFE6A")]
[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
[ComImport]
public interface WorkspaceGroup
{
	[DispId(1610743808)]
	string _Oid
	{
		[DispId(1610743808)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	[DispId(1610743809)]
	Application Application
	{
		[DispId(1610743809)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	[DispId(1610743810)]
	WorkspaceGroups Parent
	{
		[DispId(1610743810)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	/// <summary>
	/// A failing HRESULT from the server surfaces as an exception, because no member here opts into
	/// PreserveSig.
	/// </summary>
	[DispId(1610743811)]
	[MethodImpl(MethodImplOptions.InternalCall)]
	void Drop();

	[DispId(1610743812)]
	string Name
	{
		[DispId(1610743812)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
		// Restricted and hidden, so this setter is kept out of script-facing type info but stays
		// callable from .NET.
		[DispId(1610743812)]
		[param: In]
		[param: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
		set;
	}

	[DispId(1610743813)]
	string Title
	{
		[DispId(1610743813)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
		[DispId(1610743813)]
		[param: In]
		[param: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		set;
	}

	/// <summary>
	/// Returns the GroupedWorkspaces type, not the Workspaces collection interface.
	/// </summary>
	[DispId(1610743815)]
	GroupedWorkspaces Workspaces
	{
		[DispId(1610743815)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	[DispId(1610743816)]
	bool CanUse
	{
		[DispId(1610743816)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	/// <summary>
	/// Getter and setter share one DispId, so dispatch clients see a single Permission property.
	/// The setter takes an object marshaled as a VARIANT rather than the typed interface the getter
	/// returns.
	/// </summary>
	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610743817)]
	[SpecialName]
	[return: MarshalAs(UnmanagedType.Interface)]
	global::braraVio.Interop.DbServer.Permission get_Permission();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[SpecialName]
	[DispId(1610743817)]
	void set_Permission([In][MarshalAs(UnmanagedType.Struct)] object ppPermission);

	[DispId(1610743819)]
	Properties Properties
	{
		[DispId(1610743819)]
		[return: MarshalAs(UnmanagedType.Interface)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	/// <summary>
	/// Only the getter is declared as a property here; its setter is the separate set_TitlePrq
	/// below, tied to it by the shared DispId.
	/// </summary>
	[DispId(1610743820)]
	global::braraVio.Interop.DbServer.ParserRequest TitlePrq { [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743820)] [return: MarshalAs(UnmanagedType.Interface)] get; }

	[MethodImpl(MethodImplOptions.InternalCall)]
	[SpecialName]
	[DispId(1610743820)]
	void set_TitlePrq([In][MarshalAs(UnmanagedType.Struct)] object ppTitlePrq);

	[DispId(1610743822)]
	string StaticTitle
	{
		[DispId(1610743822)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
		[DispId(1610743822)]
		[param: In]
		[param: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		set;
	}

	[DispId(1610743825)]
	string Comment
	{
		[DispId(1610743825)]
		[return: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
		get;
		[DispId(1610743825)]
		[param: In]
		[param: MarshalAs(UnmanagedType.BStr)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		[TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
		set;
	}

	[DispId(1610743827)]
	int ItemIndex
	{
		[DispId(1610743827)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		get;
	}

	[MethodImpl(MethodImplOptions.InternalCall)]
	[DispId(1610743828)]
	[SpecialName]
	[return: MarshalAs(UnmanagedType.Interface)]
	global::braraVio.Interop.DbServer.ParserRequest get_ViewStatePrq();

	[MethodImpl(MethodImplOptions.InternalCall)]
	[SpecialName]
	[DispId(1610743828)]
	void set_ViewStatePrq([In][MarshalAs(UnmanagedType.Struct)] object ppPrq);
}
