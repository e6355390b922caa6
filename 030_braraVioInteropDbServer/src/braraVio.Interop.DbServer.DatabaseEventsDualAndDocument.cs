/*
 * Declares COM interop bindings for a database server: an IUnknown-based interface of twelve
 * callback methods, one delegate per callback with matching parameters, and the dual Document
 * interface for reading, saving and acting on a stored document. The runtime builds every call
 * from these declarations alone, and the COM object behind the reference, found through the Guid
 * attributes, supplies the behaviour. The callbacks pass Document references. Document in turn
 * hands out Documents, Field, Verbs, User and Permission objects. The declared order of members in
 * each interface fixes the vtable slot each call uses, so inserting, removing or reordering
 * members sends calls to the wrong native function.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace braraVio.Interop.DbServer
{
    /// <summary>
    /// Because the interface is IUnknown-based, calls go only through the vtable, with each method
    /// taking the next slot after the three IUnknown slots. There are no DispIds, so late-bound
    /// IDispatch callers cannot reach it. FOleAutomation limits signatures to Automation-compatible
    /// types, and FHidden keeps it out of type-library browsers.
    /// </summary>
    [ComImport]
    [Guid("62D14808-8074-4C53-AF70-0AF11110B6EB")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FOleAutomation)]
    public interface DatabaseEventsDual
    {
        /// <summary>
        /// InternalCall marks the body as supplied by the runtime's COM call path, so there is no
        /// managed implementation to edit here or on any member below.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Shutdown();

        /// <summary>
        /// The document is passed as a COM interface pointer, so the receiver works on the server's
        /// live object through a wrapper.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DocumentCreated([MarshalAs(UnmanagedType.Interface), In] Document pDocument);

        [MethodImpl(MethodImplOptions.InternalCall)]
        void DocumentOpen([MarshalAs(UnmanagedType.Interface), In] Document pDocument);

        [MethodImpl(MethodImplOptions.InternalCall)]
        void DocumentClosed([MarshalAs(UnmanagedType.Interface), In] Document pDocument);

        /// <summary>
        /// VerbId is the same OrgDbStdVerbsEnum type that DoVerb1 and DoVerb2 on Document accept.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DocumentVerb([MarshalAs(UnmanagedType.Interface), In] Document pDocument, [In] OrgDbStdVerbsEnum VerbId);

        /// <summary>
        /// The DateTime travels as an OLE Automation DATE. pObject arrives as an IDispatch
        /// reference typed object, so its members are reached only by late binding or casting.
        /// pbAbort is in/out: the implementer sees the caller's value and may overwrite it, and the
        /// new value is copied back when the call returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Progress([In] OrgDbProgressEnum ProgressId, [In] double dblProgress, [In] DateTime TimeRemaining, [In, MarshalAs(UnmanagedType.IDispatch)] object pObject, [In, Out] ref bool pbAbort);

        /// <summary>
        /// Timeout is a DATE like TimeRemaining above. It has no In attribute, but a by-value
        /// parameter is marshaled inward only anyway.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShutdownWarning(DateTime Timeout);

        /// <summary>
        /// hrError is an HRESULT held as a raw int, so failure codes with the high bit set show up
        /// as negative numbers; for example, 0x80004005 reads as -2147467259. pbContinue is in/out,
        /// like pbAbort.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Aborting([In] int hrError, [In] int lCookie, [In, Out] ref bool pbContinue);

        /// <summary>
        /// Error and SqlStructureConsistency carry no arguments, so a receiver learns only that the
        /// call happened.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Error();

        [MethodImpl(MethodImplOptions.InternalCall)]
        void SqlStructureConsistency();

        /// <summary>
        /// hrError uses the same raw-int HRESULT form as in Aborting.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShutdownEx([In] int hrError);

        /// <summary>
        /// Progress2 matches Progress except for the BSTR description in second position. Hidden
        /// and restricted, it is kept from browsers and macro languages but still occupies the last
        /// vtable slot.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted)]
        void Progress2([In] OrgDbProgressEnum ProgressId, [MarshalAs(UnmanagedType.BStr), In] string bstrProgressDescription, [In] double dblProgress, [In] DateTime TimeRemaining, [In, MarshalAs(UnmanagedType.IDispatch)] object pObject, [In, Out] ref bool pbAbort);
    }

    /// <summary>
    /// Each delegate mirrors exactly one interface method, and ComVisible(false) keeps the
    /// delegates out of any type library exported from this assembly. Where the interface has ref
    /// bool, the delegate has out bool, so a handler must assign the flag and never sees the value
    /// the caller passed in.
    /// </summary>
    [ComVisible(false)]
    public delegate void DatabaseEventsDual_AbortingEventHandler([In] int hrError, [In] int lCookie, out bool pbContinue);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_DocumentClosedEventHandler([MarshalAs(UnmanagedType.Interface), In] Document pDocument);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_DocumentCreatedEventHandler([MarshalAs(UnmanagedType.Interface), In] Document pDocument);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_DocumentOpenEventHandler([MarshalAs(UnmanagedType.Interface), In] Document pDocument);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_DocumentVerbEventHandler([MarshalAs(UnmanagedType.Interface), In] Document pDocument, [In] OrgDbStdVerbsEnum VerbId);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_ErrorEventHandler();

    /// <summary>
    /// The parameter order follows Progress2, with the description second, so handlers for Progress
    /// and Progress2 cannot share a method.
    /// </summary>
    [ComVisible(false)]
    public delegate void DatabaseEventsDual_Progress2EventHandler([In] OrgDbProgressEnum ProgressId, [MarshalAs(UnmanagedType.BStr), In] string bstrProgressDescription, [In] double dblProgress, [In] DateTime TimeRemaining, [In, MarshalAs(UnmanagedType.IDispatch)] object pObject, out bool pbAbort);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_ProgressEventHandler([In] OrgDbProgressEnum ProgressId, [In] double dblProgress, [In] DateTime TimeRemaining, [In, MarshalAs(UnmanagedType.IDispatch)] object pObject, out bool pbAbort);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_ShutdownEventHandler();

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_ShutdownExEventHandler([In] int hrError);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_ShutdownWarningEventHandler(DateTime Timeout);

    [ComVisible(false)]
    public delegate void DatabaseEventsDual_SqlStructureConsistencyEventHandler();

    [ComImport]
    [Guid("49080F9B-C91E-4E06-A670-E181AD32A4BF")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public partial interface Document
    {
        /// <summary>
        /// Document has no InterfaceType attribute, so the runtime treats it as dual. .NET calls
        /// use vtable slots in declared order after the IDispatch slots, while late-bound clients
        /// use the DispIds, which rise from 1610743808. Restricted members such as _Oid stay in the
        /// vtable but are hidden from macro languages.
        /// </summary>
        [DispId(1610743808)]
        string _Oid
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743808)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            get;
        }

        [DispId(1610743809)]
        Documents Parent
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(1610743809)]
            get;
        }

        [DispId(1610743810)]
        OrgDbDocTypesEnum Type
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743810)]
            get;
        }

        [DispId(1610743811)]
        string UserClassId
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743811)]
            get;
        }

        [DispId(1610743812)]
        string _UserClassId
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743812)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            get;
        }

        [DispId(1610743813)]
        string ProgId
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743813)]
            get;
        }

        [DispId(1610743814)]
        string UserType
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743814)]
            get;
        }

        /// <summary>
        /// HostAppName has only a setter, so its value cannot be read back through this interface.
        /// </summary>
        [DispId(1610743815)]
        string HostAppName
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743815)]
            [param: In]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }

        [DispId(1610743816)]
        string LinkName
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743816)]
            get;
        }

        [DispId(1610743817)]
        string PackedFileName
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743817)]
            get;
        }

        /// <summary>
        /// One call returns type, user class id, link name, package name and URL flag through out
        /// parameters. The marshaler turns each out BSTR into a string and frees it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743818)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        void _GetInfo(out OrgDbDocTypesEnum pType, [MarshalAs(UnmanagedType.BStr)] out string pbstrUserClassId, [MarshalAs(UnmanagedType.BStr)] out string pbstrLinkName, [MarshalAs(UnmanagedType.BStr)] out string pbstrPackageName, out bool pbIsUrl);

        [DispId(1610743819)]
        bool CanWrite
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743819)]
            get;
        }

        [DispId(1610743820)]
        DateTime CreationTime
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743820)]
            get;
        }

        [DispId(1610743821)]
        DateTime ModificationTime
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743821)]
            get;
        }

        [DispId(1610743822)]
        Field Field
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(1610743822)]
            get;
        }

        [DispId(1610743823)]
        string RecordOid
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743823)]
            get;
        }

        [DispId(1610743824)]
        string _RecordOid
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743824)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            get;
        }

        [DispId(1610743825)]
        bool Visible
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743825)]
            get;
        }

        [DispId(1610743826)]
        bool Dirty
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743826)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743827)]
        void Save();

        /// <summary>
        /// Close1 and DoVerb1 are hidden and restricted yet keep their vtable slots, so deleting
        /// them would shift every later member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743828)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted)]
        void Close1();

        [DispId(1610743829)]
        Verbs Verbs
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [DispId(1610743829)]
            get;
        }

        /// <summary>
        /// Default arguments are compiled into each call site, so callers that omit VerbId pass
        /// ORGDB_STDVERB_PRIMARY, and a changed default reaches callers only when they are
        /// recompiled.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743830)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden | TypeLibFuncFlags.FRestricted)]
        void DoVerb1([In] OrgDbStdVerbsEnum VerbId = OrgDbStdVerbsEnum.ORGDB_STDVERB_PRIMARY);

        /// <summary>
        /// _OleObject is marshaled as IUnknown and OleObject below as IDispatch, so only OleObject
        /// supports late-bound member calls.
        /// </summary>
        [DispId(1610743831)]
        object _OleObject
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IUnknown)]
            [DispId(1610743831)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            get;
        }

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743832)]
        void SaveAs([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In] OrgDbDocSaveAsEnum Options = OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE);

        /// <summary>
        /// IndexerName gives the indexer the metadata name DefaultExtension, so C# code reads it as
        /// document[options] while other languages see a parameterized property of that name.
        /// </summary>
        [DispId(1610743833)]
        [IndexerName("DefaultExtension")]
        string this[[In] OrgDbDocSaveAsEnum Options = OrgDbDocSaveAsEnum.ORGDB_DOCSAVEAS_FILE]
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743833)]
            get;
        }

        [DispId(1610743834)]
        int Size
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743834)]
            get;
        }

        [DispId(1610743835)]
        string Text
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [DispId(1610743835)]
            get;
        }

        [DispId(1610743836)]
        object Picture
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            [DispId(1610743836)]
            get;
        }

        /// <summary>
        /// Owner, ReadPermission and WritePermission are declared as get_/set_ methods with
        /// SpecialName because a C# property cannot have a getter returning a typed interface and a
        /// setter taking a VARIANT. Each pair shares one DispId, and the next member skips one, so
        /// 1610743837 is followed by 1610743839.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743837)]
        User get_Owner();

        /// <summary>
        /// The setter takes object marshaled as a VARIANT, so any value the marshaler can wrap
        /// passes through, and null arrives as VT_EMPTY. Whether a given value is accepted is
        /// decided by the server.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743837)]
        void set_Owner([In, MarshalAs(UnmanagedType.Struct)] object ppOwner);

        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743839)]
        Permission get_ReadPermission();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743839)]
        void set_ReadPermission([In, MarshalAs(UnmanagedType.Struct)] object ppPermission);

        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743841)]
        Permission get_WritePermission();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(1610743841)]
        void set_WritePermission([In, MarshalAs(UnmanagedType.Struct)] object ppPermission);

        [DispId(1610743843)]
        bool CanRead
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743843)]
            get;
        }

        [DispId(1610743844)]
        bool IsUrl
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743844)]
            get;
        }

        /// <summary>
        /// The SAFEARRAY comes back as System.Array, with element type and rank set by the server,
        /// so callers must inspect or cast it before indexing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743845)]
        Array ReadHeader();

        /// <summary>
        /// Offset and length are 32-bit ints, as is Size, so one call cannot address past
        /// int.MaxValue.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743846)]
        Array ReadData([In] int lOffset, [In] int lBytes);

        [DispId(1610743847)]
        bool IsOpenInOtherSession
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1610743847)]
            get;
        }

        /// <summary>
        /// DoVerb2 is hidden and restricted like DoVerb1. Both of its defaults are compiled into
        /// callers.
        /// </summary>
        [DispId(1610743848)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        void DoVerb2([In] OrgDbStdVerbsEnum VerbId = OrgDbStdVerbsEnum.ORGDB_STDVERB_PRIMARY, [In] OrgDbDoVerbEnum Options = OrgDbDoVerbEnum.ORGDB_DOVERB_NORMAL);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743849)]
        void Refresh();

        [DispId(1610743850)]
        object OleObject
        {
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            [DispId(1610743850)]
            get;
        }

        /// <summary>
        /// Clone occupies the final vtable slot. Members appended after it leave earlier slots
        /// intact, while inserting above it moves Clone and every member after the insertion point.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743851)]
        Document Clone();
    }
}
