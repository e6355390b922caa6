/*
 * Declares the COM interface for an open database file, covering table lookup, transactions,
 * connection string and closing. OrgDbPropertyInjector calls it in a fixed order:
 * BeginTransaction, edits reached through Tables, then Commit, or Rollback on any exception, and
 * finally Close. The transaction methods take an optional OrgDbTransactionTypesEnum; a C# caller
 * that omits it passes 0, ORGDB_XTYPE_ALL.
 */
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
	[Guid("C8410554-3416-4E7D-8003-CDBB6EEEFC2F")]
	[TypeIdentifier]
	[ComImport]
	public interface _Database
	{
		/// <summary>Tables</summary>
		[DispId(1610743839)]
		Tables Tables
		{
			// Callers test names with IsItem before indexing, so unknown tables are skipped
			// instead of raising errors.
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743839)]
			[return: MarshalAs(UnmanagedType.Interface)]
			get;
		}

		/// <summary>BeginTransaction</summary>
		/// <param name="XType">[Optional]</param>
		[DispId(1610743883)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void BeginTransaction([In][Optional] OrgDbTransactionTypesEnum XType);

		/// <summary>Commit</summary>
		/// <param name="XType">[Optional]</param>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610743884)]
		void Commit([In][Optional] OrgDbTransactionTypesEnum XType);

		/// <summary>Rollback</summary>
		/// <param name="XType">[Optional]</param>
		[MethodImpl(MethodImplOptions.InternalCall)]
		[DispId(1610743885)]
		void Rollback([In][Optional] OrgDbTransactionTypesEnum XType);

		/// <summary>ConnectionString</summary>
		[DispId(1610743876)]
		string ConnectionString
		{
			// Marshalled as a BSTR. GetConnectionString reads it after opening the file
			// exclusively.
			[DispId(1610743876)]
			[MethodImpl(MethodImplOptions.InternalCall)]
			[return: MarshalAs(UnmanagedType.BStr)]
			get;
			[MethodImpl(MethodImplOptions.InternalCall)]
			[DispId(1610743876)]
			[param: In]
			[param: MarshalAs(UnmanagedType.BStr)]
			set;
		}

		/// <summary>Close</summary>
		[DispId(1610743898)]
		[MethodImpl(MethodImplOptions.InternalCall)]
		void Close();
	}
}
