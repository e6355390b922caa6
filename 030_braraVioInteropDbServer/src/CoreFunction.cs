/*
 * Declares a read-only dual COM interface that describes one native function entry in a
 * CoreFunctions collection: its name, its argument types and names, and its return type. No member
 * has a setter, so managed code can only query these values through the COM wrapper.
 */
namespace braraVio.Interop.DbServer
{
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	[Guid("772A9B9D-4FCA-47D5-B276-2EA229603D73"), ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
	public interface CoreFunction
	{
		/// <summary>
		/// _Oid is hidden from type library browsers but can still be called from C#.
		/// </summary>
		[DispId(1610743808)]
		string _Oid
		{
			[TypeLibFunc(TypeLibFuncFlags.FHidden)]
			[DispId(1610743808)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1610743809)]
		CoreFunctions Parent
		{
			[DispId(1610743809)]
			[return: MarshalAs(UnmanagedType.Interface)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(1610743810)]
		string Name
		{
			[DispId(1610743810), MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
		}

		[DispId(1610743811)]
		Array ArgumentTypes
		{
			[DispId(1610743811)]
			[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_RECORD, SafeArrayUserDefinedSubType = typeof(OrgDbValTypesEnum))]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		[DispId(1610743812)]
		OrgDbValTypesEnum ReturnType
		{
			[DispId(1610743812)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			get;
		}

		/// <summary>
		/// ArgumentNames is restricted and hidden while ArgumentTypes is public, and both are
		/// returned as an Array.
		/// </summary>
		[DispId(1610743813)]
		Array ArgumentNames
		{
			[DispId(1610743813), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
			get;
		}

		[DispId(1610743814)]
		int ItemIndex
		{
			[MethodImpl(MethodImplOptions.InternalCall), DispId(1610743814)]
			get;
		}
	}
}
