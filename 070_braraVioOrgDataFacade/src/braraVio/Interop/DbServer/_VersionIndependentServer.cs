/*
 * COM entry point of the native database server that opens a database file for a user name and
 * password.
 */
namespace braraVio.Interop.DbServer {
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;

	[TypeIdentifier, Guid("6AC75E70-9CF4-4826-8622-BEDAEF9B1DCC")]
	[ComImport]
	public interface _VersionIndependentServer {
		/// <summary>
		/// The opened session comes back as a late-bound IDispatch object, which callers cast to
		/// the interface they need.
		/// </summary>
		[return: MarshalAs(UnmanagedType.IDispatch)]
		[MethodImpl(MethodImplOptions.InternalCall), DispId(0x60020000)]
		object Open([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [MarshalAs(UnmanagedType.BStr), In] string bstrPassword, [Optional, In] OrgDbOpenEnum Options);
	}
}
