/*
 * Declares the COM interop types for the database server. These are the open-mode and
 * transaction-type enums, and the Property, Field and _Database interfaces that are called through
 * their dispatch IDs. It also declares this tool's process exit codes. TypeIdentifier marks these
 * declarations for type equivalence, so they match other declarations that share the scope GUID
 * and name or the interface GUID.
 */
namespace braraVio.Interop.DbServer
{
    using System; 
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using System.Reflection;
    
    
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbOpenEnum")]
    public enum OrgDbOpenEnum
    {
        
        ORGDB_OPEN_NORMAL = 0,
        
        ORGDB_OPEN_EXCLUSIVE = 16,
        
        ORGDB_OPEN_READONLY = 32,
        
        ORGDB_OPEN_NEWSESSION = 256,
        
        ORGDB_OPEN_AUTOCOMPACT = 8192,
        
        ORGDB_OPEN_DELETEJOURNAL = 16384,
        
        ORGDB_OPEN_ADMIN_DATABASE = 65536,
        
        ORGDB_OPEN_ADMIN_USERS = 131072,
        
        /// <summary>
        /// Equals ADMIN_DATABASE | ADMIN_USERS: 65536 + 131072 = 196608.
        /// </summary>
        ORGDB_OPEN_ADMIN_ALL = 196608,
    }
    
    [TypeIdentifier("b0a04808-c47f-462e-84f3-00636d889e24", "braraVio.Interop.DbServer.OrgDbTransactionTypesEnum")]
    public enum OrgDbTransactionTypesEnum
    {
        
        /// <summary>
        /// ALL is zero, so it sets no bit. OrgDbManager passes it to begin, commit and rollback
        /// alike.
        /// </summary>
        ORGDB_XTYPE_ALL = 0,
        
        ORGDB_XTYPE_KS = 1,
        
        ORGDB_XTYPE_SQL = 2,
        
        ORGDB_XTYPE_TABLE = 4,
        
        ORGDB_XTYPE_DOCUMENT = 8,
        
        /// <summary>
        /// This value sets the top bit. unchecked lets 0x80000000 fit into the int-based enum as a
        /// negative number.
        /// </summary>
        ORGDB_XTYPE_LOCKNOW = unchecked((int)0x80000000),
    }
    
    [Guid("8625DEA7-F6EF-45BB-8AAC-29899E80BF39")]
    [TypeIdentifier()]
    [DefaultMember("Value")]
    [ComImport()]
    public interface Property
    {

        [DispId(0)]
        object Value
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Struct)]
            [DispId(0)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }

    }

    [ComImport()]
    [TypeIdentifier()]
    [Guid("0A1EFF58-9555-4836-B323-FD4DC4F7D57D")]
    [DefaultMember("Value")]
    public interface Field
    {

        [DispId(0)]
        object Value
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(0)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }

        /// <summary>
        /// PropertyAction searches this collection with IsItem, indexes it by name and adds to it
        /// with Create.
        /// </summary>
        [DispId(1610743850)]
        Properties Properties
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743850)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }

    [Guid("C8410554-3416-4E7D-8003-CDBB6EEEFC2F")]
    [ComImport()]
    [TypeIdentifier()]
    public interface _Database
    {

        [DispId(1610743839)]
        Tables Tables
        {
            [DispId(1610743839)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// XType is optional for COM callers, but OrgDbManager always passes it explicitly.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743883)]
        void BeginTransaction([In][Optional] OrgDbTransactionTypesEnum XType);

        [DispId(1610743884)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Commit([In][Optional]OrgDbTransactionTypesEnum XType);

        [DispId(1610743885)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Rollback([In][Optional] OrgDbTransactionTypesEnum XType);

        [DispId(1610743898)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Close();
    }
}

namespace braraVio.OdbUtil
{
	/// <summary>
	/// Values start at Normal = 0, so exit codes 1 to 3 mean BadArguments, FileNotFound and
	/// InternalError. A normal return from Main yields 0.
	/// </summary>
	public enum ExitCodes
	{
	   Normal,
	   BadArguments,
	   FileNotFound,
	   InternalError
	}
}
