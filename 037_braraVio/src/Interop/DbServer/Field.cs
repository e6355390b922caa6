/*
 * Declares the COM interface for a database field. Its Value is both the default member and
 * dispatch ID 0, and is passed as a VARIANT in both directions.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
	/// <summary>Field</summary>
	[Guid("0A1EFF58-9555-4836-B323-FD4DC4F7D57D")]
	[TypeIdentifier]
	[DefaultMember("Value")]
	[ComImport]
	public interface Field
	{
		/// <summary>Value</summary>
		[DispId(0)]
		object Value
		{
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[return: MarshalAs(UnmanagedType.Struct)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(0)]
			[param: In]
			[param: MarshalAs(UnmanagedType.Struct)]
			set;
		}

		/// <summary>Properties</summary>
		[DispId(1610743850)]
		Properties Properties
		{
			// Returned as an interface pointer. PropertyAction checks this collection with IsItem,
			// then creates or updates entries in it.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743850)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}
	}
}
