/*
 * Declares the COM interface for one named field property. Its Value is the default member at
 * dispatch ID 0 and is passed as a VARIANT; PropertyAction reads it to compare and writes it to
 * update.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
	/// <summary>Property</summary>
	[Guid("8625DEA7-F6EF-45BB-8AAC-29899E80BF39")]
	[TypeIdentifier]
	[DefaultMember("Value")]
	[ComImport]
	public interface Property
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
	}
}
