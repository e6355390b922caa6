/*
 * Declares COM interop types for a database server: four option enums and interfaces for tables,
 * fields, stored variables, properties, relations and users. Each interface is a ComImport type
 * carrying a TypeIdentifier, so the runtime treats it as equivalent to a matching type with the
 * same GUID, and each member call goes to the server through its dispatch ID. Navigation goes from
 * a _Table to its Fields, Properties and DetailRelations, and from a Relation to its DetailTable.
 * Enum values are passed as the option arguments of table methods such as FindOid and
 * SetMarkedRecords.
 */
namespace braraVio.Interop.DbServer
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    using _Array = System.Array;
    using CategoryAttribute = System.ComponentModel.CategoryAttribute;
    using COMException = System.Runtime.InteropServices.COMException;
    using DebuggerStepThroughAttribute = System.Diagnostics.DebuggerStepThroughAttribute;
    using DefaultMemberAttribute = System.Reflection.DefaultMemberAttribute;
    using DispIdAttribute = System.Runtime.InteropServices.DispIdAttribute;
    using GeneratedCodeAttribute = System.CodeDom.Compiler.GeneratedCodeAttribute;
    using Guid = System.Runtime.InteropServices.GuidAttribute;
    using InAttribute = System.Runtime.InteropServices.InAttribute;
    using TypeIdentifierAttribute = System.Runtime.InteropServices.TypeIdentifierAttribute;
    using MarshalAsAttribute = System.Runtime.InteropServices.MarshalAsAttribute;
    using MethodImplAttribute = System.Runtime.CompilerServices.MethodImplAttribute;
    using OptionalAttribute = System.Runtime.InteropServices.OptionalAttribute;
    using COM = System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// Apart from NORMAL (0), each value is a distinct power of two, so flags can be OR-ed
    /// together; for example NOEOF | FORCEREAD gives 3, and passing NORMAL alone sets no flag.
    /// </summary>
    [TypeIdentifierAttribute("B0A04808-C47F-462E-84F3-00636D889E24", "braraVio.Interop.DbServer.OrgDbNavEnum")]
    public enum OrgDbNavEnum
    {
        ORGDB_NAV_NORMAL = 0,
        ORGDB_NAV_NOEOF = 1,
        ORGDB_NAV_FORCEREAD = 2,
        ORGDB_NAV_DETAILEOF = 8,
        ORGDB_NAV_NORELATIONS = 16,
        ORGDB_NAV_NOFIXRELATIONS = 32,
        ORGDB_NAV_NOREPOSITION = 64,
        ORGDB_NAV_NOSKIPCACHE = 128,
        ORGDB_NAV_NOEVENTS = 256,
        ORGDB_NAV_NOBEFOREEVENTS = 512,
    }

    /// <summary>
    /// ADMIN_ALL equals ADMIN_DATABASE | ADMIN_USERS: 65536 + 131072 = 196608, so it sets both
    /// admin bits.
    /// </summary>
    [TypeIdentifierAttribute("B0A04808-C47F-462E-84F3-00636D889E24", "braraVio.Interop.DbServer.OrgDbOpenEnum")]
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
        ORGDB_OPEN_ADMIN_ALL = 196608,
    }

    /// <summary>
    /// Plain selector with two values, not a flag set.
    /// </summary>
    [TypeIdentifierAttribute("B0A04808-C47F-462E-84F3-00636D889E24", "braraVio.Interop.DbServer.OrgDbTableTypesEnum")]
    public enum OrgDbTableTypesEnum
    {
        ORGDB_TABLETYPE_KS = 0,
        ORGDB_TABLETYPE_SQL = 1,
    }

    /// <summary>
    /// Passed as the Options argument of _Table.SetMarkedRecords, where NORMAL (0) is the default
    /// and each other value is its own bit.
    /// </summary>
    [TypeIdentifierAttribute("B0A04808-C47F-462E-84F3-00636D889E24", "braraVio.Interop.DbServer.OrgDbUserMarksEnum")]
    public enum OrgDbUserMarksEnum
    {
        ORGDB_USERMARKS_NORMAL = 0,
        ORGDB_USERMARKS_AND = 1,
        ORGDB_USERMARKS_OR = 2,
        ORGDB_USERMARKS_INVERTBEFORE = 4,
        ORGDB_USERMARKS_INVERTAFTER = 8,
        ORGDB_USERMARKS_INVERT = 16,
    }

    /// <summary>
    /// DefaultMember("Item") makes the inherited indexer the default member; IsItem marshals its
    /// argument as a VARIANT, so either a string or a number can be passed.
    /// </summary>
    [System.Reflection.DefaultMember("Item")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("46C95C62-99C1-4220-9C91-A197DEC7D2E1")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface Fields : OrgDbCollection
    {
        [DispId(0x60040006)]   
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In] [MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("5022B79D-0B98-420D-B43B-98E8133F05F9")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface PersistVars : OrgDbCollection
    {
        /// <summary>
        /// Redeclared with new so the indexer returns PersistVar instead of the base collection's
        /// item type; DispId 0 makes it the COM default member.
        /// </summary>
        [DispId(0)]
        new PersistVar this[[In] [MarshalAs(UnmanagedType.Struct)] object varItem]
        {
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Only bstrName is required; C# callers may leave out the three [Optional] arguments, and
        /// an omitted object argument is sent as Type.Missing.
        /// </summary>
        [DispId(0x60040004)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        PersistVar Create([In] [MarshalAs(UnmanagedType.BStr)] string bstrName, [In, Optional] [MarshalAs(UnmanagedType.Struct)] object varValue, [In, Optional] [MarshalAs(UnmanagedType.Interface)] Table pTable, [In, Optional] [MarshalAs(UnmanagedType.Struct)] object varParserRequest);
        
        [DispId(0x60040005)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In] [MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    /// <summary>
    /// Value has DispId 0 and is the DefaultMember, so COM clients that read or assign the object
    /// itself reach this property; both accessors carry the value as a VARIANT.
    /// </summary>
    [System.Reflection.DefaultMember("Value")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("8625DEA7-F6EF-45BB-8AAC-29899E80BF39")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface Property
    {
        [DispId(0)]
        object Value
        {
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }
    }

    [System.Reflection.DefaultMember("Item")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("4D58090B-408C-4E9F-85A5-E3274B98D3CE")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface RelatedRelations : OrgDbCollection
    {
        /// <summary>
        /// Count and GetEnumerator are redeclared with new so this interface binds them to its own
        /// dispatch IDs instead of the base collection's.
        /// </summary>
        [DispId(0x60020000)]
        new int Count
        {
            [DispId(0x60020000)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// DispId -4 is the standard COM new-enum ID; the custom marshaler wraps the returned
        /// IEnumVARIANT as an IEnumerator, which lets foreach iterate the collection.
        /// </summary>
        [DispId(-4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("ADC6EFAB-0B3E-45BE-8021-CEEA02EDA435")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface Relation
    {
        /// <summary>
        /// Read-only link from a relation to the table on its detail side.
        /// </summary>
        [DispId(0x60020005)]
        Table DetailTable
        {
            [DispId(0x60020005)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Read-only; the expression comes back from the server as a BSTR.
        /// </summary>
        [DispId(0x60020009)]
        string SqlExpression
        {
            [DispId(0x60020009)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }
    }

    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("B1326194-10B5-41A3-B6B6-8F153610964F")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface User
    {
        /// <summary>
        /// Read and written as a BSTR through the same dispatch ID.
        /// </summary>
        [DispId(0x60020004)]
        string Name
        {
            [DispId(0x60020004)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            
            [DispId(0x60020004)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
    }

    [System.Reflection.DefaultMember("Item")]
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("AE1DCC8D-CF86-468C-A25F-139556D07FA0")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface Users : OrgDbCollection
    {
        /// <summary>
        /// Read-only; the server returns the user object through its interface pointer.
        /// </summary>
        [DispId(0x60040003)]
        User CurrentUser
        {
            [DispId(0x60040003)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }

    /// <summary>
    /// Both Name and Fields use the same dispatch-ID pattern as the other interfaces, so a changed
    /// ID would make calls reach a different server member.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("AAC36741-4782-4029-951A-EAB885745F3B")]
    [System.Runtime.InteropServices.TypeIdentifier()]
    public interface _Table
    {
        [DispId(0x60020004)]
        string Name
        {
            [DispId(0x60020004)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
           
            [DispId(0x60020004)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(0x60020007)]
        Fields Fields
        {
            [DispId(0x60020007)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Nav defaults to ORGDB_NAV_NORMAL, so a call with only the OID string uses no navigation
        /// flags; flags can be combined, for example ORGDB_NAV_NOEVENTS | ORGDB_NAV_NOREPOSITION.
        /// </summary>
        [DispId(0x60020014)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool FindOid([In] [MarshalAs(UnmanagedType.BStr)] string bstrOid, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        
        /// <summary>
        /// Read-only accessor that returns the table's property collection.
        /// </summary>
        [DispId(0x60020033)]
        Properties Properties
        {
            [DispId(0x60020033)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// The array travels as a SAFEARRAY passed by reference; because the parameter is marked
        /// [In] only, it is marshalled from caller to server. Options and Nav default to NORMAL
        /// (0), so only the array is required.
        /// </summary>
        [DispId(0x6002004D)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetMarkedRecords([In] ref _Array ppsaMarkedRecords, [In] OrgDbUserMarksEnum Options = OrgDbUserMarksEnum.ORGDB_USERMARKS_NORMAL, [In] OrgDbNavEnum Nav = OrgDbNavEnum.ORGDB_NAV_NORMAL);
        
        /// <summary>
        /// Read-only accessor whose collection can be walked with foreach through
        /// RelatedRelations.GetEnumerator to reach each Relation and its DetailTable.
        /// </summary>
        [DispId(0x6002005D)]
        RelatedRelations DetailRelations
        {
            [DispId(0x6002005D)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }
}
