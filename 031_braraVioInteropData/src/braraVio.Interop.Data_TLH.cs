/*
 * Declares COM interop interfaces for a nested layout model. A workspace exposes a column
 * collection, each column exposes a frame collection, and each frame exposes its own column
 * collection. Parent properties lead back up the chain, and Application reaches the root object.
 * None of these types has a managed implementation: the runtime wraps server objects in callable
 * wrappers and forwards every member to the COM server, either through the vtable or through
 * IDispatch by DispId. No member uses PreserveSig, so a failing HRESULT from any of them surfaces
 * as an exception.
 */
namespace braraVio.Interop.Data {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Dual and dispatchable, so a caller can bind early through the vtable or late through
    /// IDispatch. The Guid is the interface ID the runtime queries for when a wrapper is cast to
    /// this type. The vtable layout follows declaration order, so inserting, removing or reordering
    /// members here shifts every later slot and sends early-bound calls to the wrong server
    /// function.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("AA4494B1-A6B3-47A1-B34A-DF551231D033")]
    [ComImport()]
    public interface Workspace {
        /// <summary>
        /// _Oid is flagged restricted, which hides it from scripting clients but leaves it callable
        /// from C#. The BSTR result is converted to a managed string by the marshaller.
        /// </summary>
        [DispId(1610743808)]
        string _Oid {
            [DispId(1610743808)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            get;
        }
        /// <summary>
        /// Application and Parent return interface pointers wrapped as managed objects. Parent is
        /// typed as the owning Workspaces collection, so navigation can move back up from a
        /// workspace.
        /// </summary>
        [DispId(1610743809)]
        Application Application {
            [DispId(1610743809)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743810)]
        Workspaces Parent {
            [DispId(1610743810)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743811)]
        bool Visible {
            [DispId(1610743811)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(1610743812)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Drop();
        /// <summary>
        /// Getter and setter share one DispId, so late-bound callers reach both through a single
        /// dispatch member, as property get and property put.
        /// </summary>
        [DispId(1610743813)]
        string Name {
            [DispId(1610743813)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            // Only the setter is restricted and hidden, so type-library browsers and scripting
            // hosts present Name as read-only while C# code can still assign it.
            [DispId(1610743813)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            set;
        }
        [DispId(1610743814)]
        string Title {
            [DispId(1610743814)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1610743814)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// lIndex is optional and becomes 0 when omitted, so SetIcon(path) and SetIcon(path, 0)
        /// make the same call.
        /// </summary>
        [DispId(1610743816)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetIcon([In()] [MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In()] int lIndex = 0);
        [DispId(1610743817)]
        WorkspaceColumns Columns {
            [DispId(1610743817)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743818)]
        bool CanUse {
            [DispId(1610743818)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// Permission is declared as a get/set method pair instead of a property because the getter
        /// returns a typed Permission interface while the setter takes an object marshalled as a
        /// VARIANT, and a C# property needs one type for both accessors. Both methods carry DispId
        /// 1610743819, so through IDispatch they form one property; from C# they must be called by
        /// name.
        /// </summary>
        [SpecialName()]
        [DispId(1610743819)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.Permission get_Permission();
        /// <summary>
        /// ppPermission is marshalled as a VARIANT, so the passed object is converted to whatever
        /// VARIANT type the runtime picks for it before the server receives it.
        /// </summary>
        [SpecialName()]
        [DispId(1610743819)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_Permission([In()] [MarshalAs(UnmanagedType.Struct)] object ppPermission);
        /// <summary>
        /// Icon comes back as a plain IDispatch pointer, so its members are reachable only through
        /// late binding such as dynamic.
        /// </summary>
        [DispId(1610743821)]
        object Icon {
            [DispId(1610743821)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        [DispId(1610743822)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SaveIcon([In()] [MarshalAs(UnmanagedType.BStr)] string bstrFileName);
        [DispId(1610743823)]
        bool HasIcon {
            [DispId(1610743823)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(1610743824)]
        Properties Properties {
            [DispId(1610743824)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// Same get/set split as Permission, here between a ParserRequest interface and a VARIANT
        /// argument; ViewStatePrq further down follows the identical pattern.
        /// </summary>
        [SpecialName()]
        [DispId(1610743825)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.ParserRequest get_TitlePrq();
        [SpecialName()]
        [DispId(1610743825)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_TitlePrq([In()] [MarshalAs(UnmanagedType.Struct)] object ppTitlePrq);
        [DispId(1610743827)]
        string StaticTitle {
            [DispId(1610743827)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1610743827)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            set;
        }
        /// <summary>
        /// Both accessors are restricted and hidden, so Comment does not show in type browsers or
        /// scripting clients even though this interface exposes it to C#.
        /// </summary>
        [DispId(1610743830)]
        string Comment {
            [DispId(1610743830)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            get;
            [DispId(1610743830)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.BStr)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            set;
        }
        /// <summary>
        /// ItemIndex, like Visible, CanUse and HasIcon, declares no setter, so assigning it from C#
        /// does not compile.
        /// </summary>
        [DispId(1610743832)]
        int ItemIndex {
            [DispId(1610743832)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [SpecialName()]
        [DispId(1610743833)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.ParserRequest get_ViewStatePrq();
        [SpecialName()]
        [DispId(1610743833)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void set_ViewStatePrq([In()] [MarshalAs(UnmanagedType.Struct)] object ppPrq);
        /// <summary>
        /// The server's value is read as the enum's numeric value, so a value with no named member
        /// still passes through unchanged.
        /// </summary>
        [DispId(1610743835)]
        OrgDataGraphicsFormatEnum GraphicsFormat {
            [DispId(1610743835)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }
    
    /// <summary>
    /// Same dual COM pattern as Workspace. Its first five members repeat Workspace's DispIds and
    /// shapes, with Parent typed as the WorkspaceColumns collection.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("1FBB32F6-4121-409A-9F22-FCC87451B583")]
    [ComImport()]
    public interface WorkspaceColumn {
        [DispId(1610743808)]
        string _Oid {
            [DispId(1610743808)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            get;
        }
        [DispId(1610743809)]
        Application Application {
            [DispId(1610743809)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743810)]
        WorkspaceColumns Parent {
            [DispId(1610743810)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743811)]
        bool Visible {
            [DispId(1610743811)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(1610743812)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Drop();
        /// <summary>
        /// Width has get and put under one DispId; the int needs no marshalling attribute because a
        /// 32-bit integer crosses unchanged.
        /// </summary>
        [DispId(1610743813)]
        int Width {
            [DispId(1610743813)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1610743813)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In()]
            set;
        }
        /// <summary>
        /// Frames opens the next level down, and each WorkspaceFrame in it can expose Columns
        /// again, so the layout can nest columns inside frames inside columns.
        /// </summary>
        [DispId(1610743815)]
        WorkspaceFrames Frames {
            [DispId(1610743815)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743816)]
        Properties Properties {
            [DispId(1610743816)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743817)]
        int ItemIndex {
            [DispId(1610743817)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }
    
    /// <summary>
    /// Inherits OrgCollection but redeclares Count, GetEnumerator and IndexOfItem with new, because
    /// the runtime lays out a ComImport interface's vtable from its own declarations, not from base
    /// interfaces. These slots must therefore appear here in the order the server expects.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("54A3FC2D-EE84-4030-B691-FC7D6BD5AC95")]
    [ComImport()]
    public interface WorkspaceColumns : OrgCollection {
        /// <summary>
        /// Callers holding this interface use the slot declared here; new hides the base member of
        /// the same name.
        /// </summary>
        [DispId(1610743808)]
        new int Count {
            [DispId(1610743808)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// DispId -4 marks the enumerator member. The custom marshaller turns the server's
        /// IEnumVARIANT into a managed IEnumerator, which is what lets foreach walk the columns.
        /// The split string literals join into one assembly-qualified marshaller type name.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cus" +
            "tomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a" +
            "")]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        new System.Collections.IEnumerator GetEnumerator();
        [DispId(1610809344)]
        Application Application {
            [DispId(1610809344)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// _Parent is typed as Workspace and is restricted and hidden, whereas the Parent member
        /// declared later is an untyped IDispatch object; both are read-only.
        /// </summary>
        [DispId(1610809345)]
        Workspace _Parent {
            [DispId(1610809345)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            get;
        }
        [DispId(1610809346)]
        bool Visible {
            [DispId(1610809346)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// DispId 0 makes this the default member, so late-bound callers can index the collection
        /// directly. varItem crosses as a VARIANT, so any value convertible to one compiles here
        /// and the server decides how to resolve it.
        /// </summary>
        [DispId(0)]
        WorkspaceColumn this[[In()] [MarshalAs(UnmanagedType.Struct)] object varItem] {
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// Create takes a plain int and returns the new column already wrapped as a WorkspaceColumn
        /// interface.
        /// </summary>
        [DispId(1610809348)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        WorkspaceColumn Create([In()] int lIndex);
        [DispId(1610809349)]
        object Parent {
            [DispId(1610809349)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }
        /// <summary>
        /// IsItem takes the same VARIANT form as the indexer, so a value can be tested before it is
        /// used to fetch an item.
        /// </summary>
        [DispId(1610809350)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In()] [MarshalAs(UnmanagedType.Struct)] object varItem);
        /// <summary>
        /// IndexOfItem is redeclared last, after this interface's own members, so its vtable slot
        /// follows IsItem; moving it up would shift the slots below it.
        /// </summary>
        [DispId(1610809351)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        new int IndexOfItem([In()] [MarshalAs(UnmanagedType.Struct)] object varItem);
    }
    
    /// <summary>
    /// Repeats the shared header of _Oid, Application, Parent, Visible and Drop at the same DispIds
    /// as the other item interfaces, with Parent typed as the WorkspaceFrames collection.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("4B5B8016-A908-42A1-A071-629C2F268A2B")]
    [ComImport()]
    public interface WorkspaceFrame {
        [DispId(1610743808)]
        string _Oid {
            [DispId(1610743808)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            get;
        }
        [DispId(1610743809)]
        Application Application {
            [DispId(1610743809)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743810)]
        WorkspaceFrames Parent {
            [DispId(1610743810)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743811)]
        bool Visible {
            [DispId(1610743811)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(1610743812)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Drop();
        [DispId(1610743813)]
        int Height {
            [DispId(1610743813)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1610743813)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In()]
            set;
        }
        /// <summary>
        /// TableLayout can be read and replaced. The setter passes an interface pointer, so only an
        /// object implementing TableLayout can be assigned.
        /// </summary>
        [DispId(1610743815)]
        TableLayout TableLayout {
            [DispId(1610743815)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [DispId(1610743815)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In()]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }
        /// <summary>
        /// Columns here leads back down into a column collection, which is how frames hold nested
        /// columns.
        /// </summary>
        [DispId(1610743817)]
        WorkspaceColumns Columns {
            [DispId(1610743817)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        /// <summary>
        /// Type's setter is restricted and hidden, so the frame kind looks read-only to browsers
        /// and scripting hosts while C# code can still set it.
        /// </summary>
        [DispId(1610743818)]
        OrgDataWorkspaceFrameTypesEnum Type {
            [DispId(1610743818)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
            [DispId(1610743818)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [param: In()]
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
            set;
        }
        [DispId(1610743819)]
        Properties Properties {
            [DispId(1610743819)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610743821)]
        int ItemIndex {
            [DispId(1610743821)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }
    
    /// <summary>
    /// Mirrors WorkspaceColumns, except that it has a single Parent typed as the owning
    /// WorkspaceColumn and no untyped Parent. Count, GetEnumerator and IndexOfItem are redeclared
    /// with new for the same vtable reason.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("6DF0AB19-6F43-4D34-9A20-FBC231A3E341")]
    [ComImport()]
    public interface WorkspaceFrames : OrgCollection {
        [DispId(1610743808)]
        new int Count {
            [DispId(1610743808)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, Cus" +
            "tomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a" +
            "")]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted)]
        new System.Collections.IEnumerator GetEnumerator();
        [DispId(1610809344)]
        Application Application {
            [DispId(1610809344)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610809345)]
        WorkspaceColumn Parent {
            [DispId(1610809345)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610809346)]
        bool Visible {
            [DispId(1610809346)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
        /// <summary>
        /// As in WorkspaceColumns, DispId 0 makes the indexer the default member. Enumerating
        /// through GetEnumerator and indexing by varItem are the two ways to reach a frame.
        /// </summary>
        [DispId(0)]
        WorkspaceFrame this[[In()] [MarshalAs(UnmanagedType.Struct)] object varItem] {
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        [DispId(1610809348)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        WorkspaceFrame Create([In()] int lIndex);
        /// <summary>
        /// IsItem and IndexOfItem accept the same VARIANT form as the indexer.
        /// </summary>
        [DispId(1610809349)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In()] [MarshalAs(UnmanagedType.Struct)] object varItem);
        /// <summary>
        /// Declared last here as well, so its vtable slot comes directly after IsItem.
        /// </summary>
        [DispId(1610809350)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        new int IndexOfItem([In()] [MarshalAs(UnmanagedType.Struct)] object varItem);
    }
}
