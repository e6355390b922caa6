/*
 * Declares the managed side of a COM table server's object model: two event interfaces that carry
 * a change kind, in/out flags, search text, an Index or a Field to a listener, plus the Tables
 * collection and the Tenant object. Every interface is a ComImport declaration with no bodies, so
 * each call runs through the runtime's COM wrapper to the server, and every DispId and member
 * order must match the server's type library exactly. TableEventsDisp and TableEventsDual declare
 * the same eight methods in the same order. The Disp form is reached through IDispatch by DispId,
 * and the Dual form through its vtable by position. The handler delegates copy those eight
 * signatures one for one and are hidden from COM. Tables hands out Table objects by key, creation,
 * connection and DBF import, and holds an active Tenant, which exposes names, titles, a
 * permission, users and identifiers.
 */
namespace braraVio.Interop.DbServer {
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Same parameter list as TableEventsDisp.Changed, so a handler of this type can take that
    /// call's argument unchanged; ComVisible(false) keeps the delegate out of any type library
    /// exported from this assembly.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDisp_ChangedEventHandler([System.Runtime.InteropServices.InAttribute()] OrgDbTableChangedEnum ChangedAspect);
    
    /// <summary>
    /// pbContinue is passed by reference and marked both In and Out, so the caller's value comes in
    /// and whatever the handler leaves in it goes back out when the handler returns.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDisp_BeforeWriteEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
    
    /// <summary>
    /// Same in/out flag shape as the write and delete handlers; a handler that never assigns
    /// pbContinue hands back the value it received.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDisp_BeforeInsertEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
    
    /// <summary>
    /// The search text arrives as a BSTR converted to a managed string and is input only; pbBusy is
    /// the one argument a handler can send back.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDisp_SearchingTextEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrFindText, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbBusy);
    
    /// <summary>
    /// pIndex is marshaled as a COM interface pointer and surfaces as the Index wrapper; bBusy is a
    /// plain input, so assigning it inside a handler changes nothing for the caller.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDisp_ReindexingEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Index pIndex, [System.Runtime.InteropServices.InAttribute()] bool bBusy);
    
    /// <summary>
    /// Takes a single by-value bool, so a handler of this type has no way to return anything to the
    /// caller.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDisp_ModifyingFieldsEventHandler([System.Runtime.InteropServices.InAttribute()] bool bBusy);
    
    /// <summary>
    /// Same in/out pbContinue shape as BeforeWrite and BeforeInsert, matching
    /// TableEventsDisp.BeforeDelete.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDisp_BeforeDeleteEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
    
    /// <summary>
    /// pField comes across as an interface pointer wrapped as Field; nothing flows back to the
    /// caller.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDisp_LookupValueListChangedEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Field pField);
    
    /// <summary>
    /// The dispatch interface for TableEvents
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("033EB42D-3E3F-4F1E-A36C-FAC516D7FB03")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.ComImportAttribute()]
    public interface TableEventsDisp {
        
        /// <summary>
        /// Because the interface is InterfaceIsIDispatch, callers reach each method through
        /// IDispatch::Invoke by its DispId, 1 through 8, and not by position, so changing a number
        /// here breaks the match with the server's numbering for that event. PreserveSig, set on
        /// all eight methods, keeps the declared void signature instead of rewriting it around an
        /// HRESULT.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void Changed([System.Runtime.InteropServices.InAttribute()] OrgDbTableChangedEnum ChangedAspect);
        
        /// <summary>
        /// The In and Out pair on the ref bool makes the argument round-trip: it is read from the
        /// caller and written back after the sink returns. For COM interface members a bool
        /// marshals as a VARIANT_BOOL by default.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void BeforeWrite([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
        
        /// <summary>
        /// DispId 3; uses the same round-trip pbContinue as BeforeWrite and BeforeDelete.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void BeforeInsert([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
        
        /// <summary>
        /// Two arguments in dispatch order: the search text as an in-only BSTR, then pbBusy, which
        /// is in/out.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void SearchingText([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrFindText, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbBusy);
        
        /// <summary>
        /// UnmanagedType.Interface sends pIndex as a raw interface pointer, which the runtime wraps
        /// as Index; bBusy is in only.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void Reindexing([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Index pIndex, [System.Runtime.InteropServices.InAttribute()] bool bBusy);
        
        /// <summary>
        /// DispId 6 takes only an in-only bool, so no value returns through it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void ModifyingFields([System.Runtime.InteropServices.InAttribute()] bool bBusy);
        
        /// <summary>
        /// DispId 7; the in/out pbContinue comes back to the caller just as it does for
        /// BeforeWrite.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void BeforeDelete([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
        
        /// <summary>
        /// DispId 8; pField is passed as an interface pointer and nothing is returned.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void LookupValueListChanged([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Field pField);
    }
    
    /// <summary>
    /// The dual interface for TableEvents
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("5817BDF5-F2A6-4EA3-97B8-82103F9A1E21")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden | System.Runtime.InteropServices.TypeLibTypeFlags.FOleAutomation)]
    [System.Runtime.InteropServices.ComImportAttribute()]
    public interface TableEventsDual {
        
        /// <summary>
        /// InterfaceIsIUnknown means calls go through the vtable, so each method's slot is its
        /// position after the three IUnknown methods. The eight members must stay in exactly this
        /// order, which mirrors TableEventsDisp's DispIds 1 to 8. Without PreserveSig the HRESULT
        /// form is implied: a failing HRESULT on a managed call through this interface is thrown as
        /// an exception, and an exception from a managed implementation goes back as a failing
        /// HRESULT.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void Changed([System.Runtime.InteropServices.InAttribute()] OrgDbTableChangedEnum ChangedAspect);
        
        /// <summary>
        /// Second vtable slot; pbContinue round-trips through the In and Out attributes, as in the
        /// Disp form.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void BeforeWrite([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void BeforeInsert([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
        
        /// <summary>
        /// Fourth slot; the BSTR text is input only and pbBusy is in/out, the same as
        /// TableEventsDisp.SearchingText.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void SearchingText([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrFindText, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbBusy);
        
        /// <summary>
        /// Fifth slot; the Index pointer and the by-value bBusy marshal the same way as in the Disp
        /// form.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void Reindexing([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Index pIndex, [System.Runtime.InteropServices.InAttribute()] bool bBusy);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void ModifyingFields([System.Runtime.InteropServices.InAttribute()] bool bBusy);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void BeforeDelete([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
        
        /// <summary>
        /// Last slot; adding a member anywhere above this one would shift it and every later slot
        /// against the server's layout.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void LookupValueListChanged([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Field pField);
    }

    /// <summary>
    /// The Dual handler delegates repeat the Disp ones signature for signature; their order here
    /// differs from the interface, which does no harm because delegates have no slot layout.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDual_BeforeDeleteEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDual_BeforeInsertEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDual_BeforeWriteEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbContinue);
    
    /// <summary>
    /// Matches TableEventsDual.Changed, whose only argument is the OrgDbTableChangedEnum value.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDual_ChangedEventHandler([System.Runtime.InteropServices.InAttribute()] OrgDbTableChangedEnum ChangedAspect);
    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDual_LookupValueListChangedEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Field pField);
    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDual_ModifyingFieldsEventHandler([System.Runtime.InteropServices.InAttribute()] bool bBusy);
    
    /// <summary>
    /// Same marshaling as the Disp reindexing delegate: an Index interface pointer and an in-only
    /// bool.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDual_ReindexingEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] Index pIndex, [System.Runtime.InteropServices.InAttribute()] bool bBusy);
    
    /// <summary>
    /// Only pbBusy is returned to the caller; the BSTR search text is input only.
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void TableEventsDual_SearchingTextEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrFindText, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.OutAttribute()] ref bool pbBusy);

    /// <summary>
    /// Interface Tables
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("3AE88830-DB88-4D9C-8210-010CE1405601")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.ComImportAttribute()]
    public interface Tables : OrgDbCollection {
        
        /// <summary>
        /// Count, GetEnumerator and Refresh restate OrgDbCollection's members ahead of Tables' own.
        /// A COM-imported interface's vtable is built from the members declared on it, in order, so
        /// dropping or moving these would shift every later slot. Their DispIds step by 65536 from
        /// group to group: 1610743808, then 1610809344, then 1610874880 for the members specific to
        /// Tables.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743808)]
        int Count {
            [System.Runtime.InteropServices.DispIdAttribute(1610743808)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            get;
        }

        /// <summary>
        /// DispId -4 is the standard dispatch id for an enumerator. The
        /// EnumeratorToEnumVariantMarshaler turns the server's IEnumVARIANT into an IEnumerator,
        /// which is what lets foreach run over a Tables instance. FRestricted marks the member as
        /// restricted in the type library, so scripting clients do not call it directly.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(-4)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalCookie="", MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler" +
            ", CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d" +
            "50a3a")]
        System.Collections.IEnumerator GetEnumerator();
        
        /// <summary>
        /// Sits alone in the second DispId group; it takes no arguments and returns nothing, so any
        /// effect shows only through later calls.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610809344)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void Refresh();
        
        /// <summary>
        /// First member of the third DispId group; it returns the owning Database as an interface
        /// pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874880)]
        Database Parent {
            [System.Runtime.InteropServices.DispIdAttribute(1610874880)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// DispId 0 makes this the default member, so a late-bound Tables(x) resolves here. varItem
        /// is sent as a VARIANT, because UnmanagedType.Struct on an object means VARIANT, so the
        /// key can be any value a VARIANT holds, and the server decides which kinds it accepts.
        /// IsItem and IndexOfItem take the same kind of VARIANT key.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        Table this[[System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object varItem] {
            [System.Runtime.InteropServices.DispIdAttribute(0)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Takes only a BSTR name and returns the new Table as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874882)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        Table Create([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrName);

        /// <summary>
        /// lOptions is a plain 32-bit int with no enum type, so callers compose any option bits
        /// themselves; the name and command travel as BSTRs.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874883)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        Table Connect([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrCommand, [System.Runtime.InteropServices.InAttribute()] int lOptions);

        /// <summary>
        /// Both arguments are BSTRs, a DBF file name and a table name, and the result is a Table
        /// interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874884)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        Table ImportDbf([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrDbfFileName, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrTableName);

        /// <summary>
        /// Has no arguments and no result; callers see its effect only through TableEvents sinks or
        /// later reads.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874885)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void FireChangedEvents();
        
        /// <summary>
        /// Takes the same VARIANT key as the indexer and returns a bool, which marshals as a
        /// VARIANT_BOOL by default.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874886)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        bool IsItem([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object varItem);

        /// <summary>
        /// Uses the same VARIANT key as the indexer and IsItem and returns the position as a 32-bit
        /// int.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874887)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        int IndexOfItem([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object varItem);

        /// <summary>
        /// ActiveTenant is split into get_ and set_ methods that share DispId 1610874888. The
        /// getter returns Tenant while the setter takes an object marshaled as a VARIANT, and a C#
        /// property must have a single type. SpecialName marks both as accessors. C# code therefore
        /// calls tables.get_ActiveTenant() and tables.set_ActiveTenant(t) explicitly.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874888)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        Tenant get_ActiveTenant();

        /// <summary>
        /// ppTenant is typed object, so anything that converts to a VARIANT compiles here; a Tenant
        /// wrapper goes across as an interface pointer inside that VARIANT, and the server decides
        /// what else it accepts.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874888)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_ActiveTenant([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object ppTenant);

        /// <summary>
        /// An ordinary bool property whose getter and setter share one DispId; its number skips
        /// 1610874889, and late binding relies on the value exactly as declared.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610874890)]
        bool ShowRecordsForAllTenants {
            [System.Runtime.InteropServices.DispIdAttribute(1610874890)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            get;

            [System.Runtime.InteropServices.DispIdAttribute(1610874890)]
            [param: System.Runtime.InteropServices.In()]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            set;
        }
    }

    /// <summary>
    /// Interface Tenant
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("9E4BF62A-E42A-4A8B-A0E3-A2D3C5BB3C5B")]
    [System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    [System.Runtime.InteropServices.ComImportAttribute()]
    public interface Tenant {

        /// <summary>
        /// Tenant is dual, so both vtable order and DispIds matter. The DispIds run from 1610743808
        /// with gaps, for example 1610743810 and then 1610743812, and must stay exactly as
        /// declared. Parent returns the Tenants collection as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743808)]
        Tenants Parent {
            [System.Runtime.InteropServices.DispIdAttribute(1610743808)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Has no arguments and no result; any failure reaches a managed caller as an exception,
        /// because PreserveSig is not set.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743809)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void Drop();
        
        /// <summary>
        /// A read/write BSTR property; the setter's In attribute makes the string an input-only
        /// argument.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743810)]
        string Name {
            [System.Runtime.InteropServices.DispIdAttribute(1610743810)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;

            [System.Runtime.InteropServices.DispIdAttribute(1610743810)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            set;
        }

        /// <summary>
        /// Get-only, unlike Name and StaticTitle, so there is no managed way to assign it directly
        /// through this member.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743812)]
        string Title {
            [System.Runtime.InteropServices.DispIdAttribute(1610743812)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// TitlePrq uses the same split get_/set_ pattern as ActiveTenant: the getter returns a
        /// ParserRequest interface and the setter takes a VARIANT, and both share DispId
        /// 1610743813.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743813)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ParserRequest get_TitlePrq();

        /// <summary>
        /// ppTitlePrq is an object sent as a VARIANT, so type checking against ParserRequest
        /// happens on the server side, not at compile time.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743813)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_TitlePrq([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object ppTitlePrq);

        /// <summary>
        /// A read/write BSTR kept apart from the read-only Title; its DispId sits two after
        /// TitlePrq's.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743815)]
        string StaticTitle {
            [System.Runtime.InteropServices.DispIdAttribute(1610743815)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;

            [System.Runtime.InteropServices.DispIdAttribute(1610743815)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            set;
        }

        /// <summary>
        /// Read-only; it returns the Properties collection as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743817)]
        Properties Properties {
            [System.Runtime.InteropServices.DispIdAttribute(1610743817)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Both accessors carry FHidden and FRestricted, so type-library browsers and scripting
        /// clients do not list or call Comment, while early-bound C# code can still use it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743818)]
        string Comment {
            [System.Runtime.InteropServices.DispIdAttribute(1610743818)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden | System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;

            [System.Runtime.InteropServices.DispIdAttribute(1610743818)]
            [param: System.Runtime.InteropServices.In()]
            [param: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FHidden | System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)]
            set;
        }

        /// <summary>
        /// Read-only 32-bit value with no marshaling attribute; it is passed as a plain int.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743820)]
        int SqlCookie {
            [System.Runtime.InteropServices.DispIdAttribute(1610743820)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            get;
        }

        /// <summary>
        /// Read-only 32-bit int, read straight from the server on each access.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743821)]
        int ItemIndex {
            [System.Runtime.InteropServices.DispIdAttribute(1610743821)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            get;
        }

        /// <summary>
        /// IndexerName gives this parameterized property the metadata name DisplayName instead of
        /// Item. Options is optional with a default of ORGDB_DISPLAYNAME_NORMAL, so a caller that
        /// omits it gets that value; C# indexer syntax still needs an argument, as in
        /// tenant[OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL].
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743822)]
        [System.Runtime.CompilerServices.IndexerNameAttribute("DisplayName")]
        string this[[System.Runtime.InteropServices.InAttribute(), Optional, DefaultParameterValue(OrgDbDisplayNameEnum.ORGDB_DISPLAYNAME_NORMAL)] OrgDbDisplayNameEnum Options] {
            [System.Runtime.InteropServices.DispIdAttribute(1610743822)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Permission follows the split get_/set_ pattern: the getter returns a Permission
        /// interface, and set_Permission takes a VARIANT under the same DispId 1610743823.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743823)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        Permission get_Permission();

        /// <summary>
        /// ppPermission is an object marshaled as a VARIANT, so passing the wrong kind of object
        /// compiles and is rejected only by the server.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743823)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        void set_Permission([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object ppPermission);

        /// <summary>
        /// Read-only; it returns the AuthorizedUsers collection as an interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743825)]
        AuthorizedUsers Users {
            [System.Runtime.InteropServices.DispIdAttribute(1610743825)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Restricted in the type library, so scripting clients do not see it; it is a read-only
        /// BSTR beside the unrestricted Oid.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743826)]
        string _Oid {
            [System.Runtime.InteropServices.DispIdAttribute(1610743826)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [System.Runtime.InteropServices.TypeLibFunc(System.Runtime.InteropServices.TypeLibFuncFlags.FRestricted)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Read-only BSTR with the next DispId after _Oid and no restriction flag, so late-bound
        /// clients can reach it.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1610743827)]
        string Oid {
            [System.Runtime.InteropServices.DispIdAttribute(1610743827)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)]
            get;
        }
    }
}
