// Declarations of the client's type library that this part's interfaces and their callers use and
// that the part lacked: the table layout, image list, font and macro collections, the sub forms
// and grouped workspaces, the properties collection (the same interface as the OrgDb server's),
// and the Application coclass.
namespace braraVio.Interop.Data
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using braraVio.Interop.DbServer;

    /// <summary>
    /// TableLayout is dual with no InterfaceType attribute, so calls go through the vtable in
    /// declaration order, and every member, set_TitlePrq included, must stay where it is. Each
    /// accessor repeats the member's DispId, which the runtime uses when the interface is reached
    /// through IDispatch.
    /// </summary>
    [ComImport, Guid("EC8F19C8-E1AB-43E0-B8EB-EF109782E0E7"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface TableLayout
    {
        /// <summary>
        /// 1610743808 is 0x60020000 written in decimal, the same first id _Application uses. The
        /// ids here are not contiguous (1610743814, 1610743816 and 1610743820 are absent), and each
        /// one is kept as given.
        /// </summary>
        [DispId(1610743808)]
        string _Oid { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Application here resolves to this namespace's Application interface, because a type
        /// declared in the enclosing namespace is found before one imported by the using directive.
        /// Parent returns the TableLayouts collection type.
        /// </summary>
        [DispId(1610743809)]
        Application Application { [DispId(1610743809), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610743810)]
        TableLayouts Parent { [DispId(1610743810), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Name has a getter and a setter under one DispId, whereas DisplayName below is read only.
        /// </summary>
        [DispId(1610743811)]
        string Name { [DispId(1610743811), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1610743811), MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        [DispId(1610743812)]
        string DisplayName { [DispId(1610743812), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(1610743813)]
        string StaticTitle { [DispId(1610743813), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1610743813), MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.BStr)] set; }
        /// <summary>
        /// The global:: prefix pins the type to braraVio.Interop.DbServer.ParserRequest, whatever
        /// ParserRequest might otherwise name inside this namespace.
        /// </summary>
        [DispId(1610743815)]
        global::braraVio.Interop.DbServer.ParserRequest TitlePrq { [DispId(1610743815), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The put for TitlePrq is a separate method with the getter's DispId. It takes a VARIANT
        /// (object) while the getter returns a ParserRequest interface, and a C# property has one
        /// type for both accessors. A caller writes layout.set_TitlePrq(request), and the runtime
        /// wraps the request in a VARIANT. Because it follows the getter directly, it holds the
        /// vtable slot after the getter.
        /// </summary>
        [DispId(1610743815), MethodImpl(MethodImplOptions.InternalCall)]
        void set_TitlePrq([In, MarshalAs(UnmanagedType.Struct)] object ppTitlePrq);
        [DispId(1610743817)]
        Table Table { [DispId(1610743817), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610743818)]
        bool Visible { [DispId(1610743818), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(1610743819)]
        int FormDefaultHeight { [DispId(1610743819), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(1610743819), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(1610743821)]
        FormControls FormControls { [DispId(1610743821), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610743822)]
        ListColumns ListColumns { [DispId(1610743822), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Properties resolves to the Properties interface at the end of this file, for the same
        /// reason Application does, rather than to a DbServer type of that name.
        /// </summary>
        [DispId(1610743823)]
        Properties Properties { [DispId(1610743823), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// A ComImport interface holds in its vtable only the members it declares itself, not those of
    /// OrgCollection, so Count and GetEnumerator are declared again with new as the first members.
    /// Every collection below repeats this pattern, and dropping the new members would shift all
    /// later slots.
    /// </summary>
    [ComImport, Guid("AF54FE07-FE18-4505-A385-2C24FC7F8F90"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface TableLayouts : OrgCollection
    {
        /// <summary>
        /// Count is read only and keeps DispId 1610743808 (0x60020000) in every collection of this
        /// file.
        /// </summary>
        [DispId(1610743808)]
        new int Count { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// DispId -4 is the standard id of an enumerator member (DISPID_NEWENUM). The custom
        /// marshaler turns the server's IEnumVARIANT into an IEnumerator, so foreach over the
        /// collection works, and FRestricted hides the member from type-library browsers.
        /// </summary>
        [TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// Application and Parent both return this namespace's Application interface. 1610809344 is
        /// 0x60030000, and the other collections use the same pair of ids for their Application and
        /// Parent members, although their Parent types differ.
        /// </summary>
        [DispId(1610809344)]
        Application Application { [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809345)]
        Application Parent { [DispId(1610809345), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// DispId 0 makes this the default member. varItem travels as a VARIANT, so one indexer
        /// accepts either a position or a name, as in layouts[name].
        /// </summary>
        [DispId(0)]
        TableLayout this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// IsItem tells whether varItem names a member, so a caller can check before reading
        /// through the indexer; GetRecordLabelPrq follows the same pattern with a table's
        /// properties.
        /// </summary>
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
        /// <summary>
        /// The setter takes its value marshaled as a VARIANT, while the getter returns an interface
        /// pointer. Its DispId 1610809348 is lower than IsItem's 1610809350 although it comes after
        /// it, because the vtable follows declaration order, not id order.
        /// </summary>
        [DispId(1610809348)]
        TableLayout ActiveTableLayout { [DispId(1610809348), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; [DispId(1610809348), MethodImpl(MethodImplOptions.InternalCall)] [param: In, MarshalAs(UnmanagedType.Struct)] set; }
    }

    /// <summary>
    /// The CoClass attribute lets new ImageList() create an ImageListClass. The mscomctl namespace
    /// at the end of this file declares an ImageList interface too, so code that imports both
    /// namespaces must qualify the name.
    /// </summary>
    [ComImport, Guid("D789C550-F570-4490-B169-FD216CE550A1"), CoClass(typeof(ImageListClass))]
    public interface ImageList : _ImageList
    {
    }

    /// <summary>
    /// _ImageList has no collection base and no Count. Its ids jump from 1610743808 to 1610743811,
    /// and Drop, Save, Load and SaveImage follow in that vtable order.
    /// </summary>
    [ComImport, Guid("A44B0C1E-65CC-4A59-864B-046CEC220272"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface _ImageList
    {
        [DispId(1610743808)]
        string Name { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(1610743811), MethodImpl(MethodImplOptions.InternalCall)]
        void Drop();
        [DispId(1610743812), MethodImpl(MethodImplOptions.InternalCall)]
        void Save([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName);
        [DispId(1610743813), MethodImpl(MethodImplOptions.InternalCall)]
        void Load([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName);
        /// <summary>
        /// varIndex is marshaled as a VARIANT, so an int and a string go through the same
        /// parameter; the image is written to bstrFileName.
        /// </summary>
        [DispId(1610743814), MethodImpl(MethodImplOptions.InternalCall)]
        void SaveImage([In, MarshalAs(UnmanagedType.Struct)] object varIndex, [In, MarshalAs(UnmanagedType.BStr)] string bstrFileName);
    }

    /// <summary>
    /// ImageLists follows the same collection layout as TableLayouts, and its indexer returns this
    /// namespace's ImageList, not the mscomctl one.
    /// </summary>
    [ComImport, Guid("13A2DC57-EC28-4813-8866-0C1E491C4D84"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ImageLists : OrgCollection
    {
        [DispId(1610743808)]
        new int Count { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [DispId(1610809344)]
        Application Application { [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809345)]
        Application Parent { [DispId(1610809345), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0)]
        ImageList this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    /// <summary>
    /// Fonts repeats the collection layout; its indexer returns Font objects by position or name.
    /// </summary>
    [ComImport, Guid("ACD7A221-6FE0-4BE0-8E80-353ED804C10A"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Fonts : OrgCollection
    {
        [DispId(1610743808)]
        new int Count { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [DispId(1610809344)]
        Application Application { [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809345)]
        Application Parent { [DispId(1610809345), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0)]
        Font this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    /// <summary>
    /// DefaultFonts is not a collection: it has four read-only Font properties with consecutive ids
    /// from 1610743808, and no Count, enumerator or indexer.
    /// </summary>
    [ComImport, Guid("8F5555CE-B3E1-49A5-BC49-FB4A04C5EE9A"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface DefaultFonts
    {
        [DispId(1610743808)]
        Font StaticFont { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610743809)]
        Font DynamicFont { [DispId(1610743809), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610743810)]
        Font EditableFont { [DispId(1610743810), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610743811)]
        Font ListFont { [DispId(1610743811), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Macros repeats the collection layout for Macro objects.
    /// </summary>
    [ComImport, Guid("AA23F7BB-104E-4172-B5D6-D762F8A6C8DA"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Macros : OrgCollection
    {
        [DispId(1610743808)]
        new int Count { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [DispId(1610809344)]
        Application Application { [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809345)]
        Application Parent { [DispId(1610809345), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0)]
        Macro this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    /// <summary>
    /// SubForms differs in Parent, which returns a FormControl rather than the Application.
    /// </summary>
    [ComImport, Guid("7DCE13B6-C975-4E2C-A400-DBD2FDF90946"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface SubForms : OrgCollection
    {
        [DispId(1610743808)]
        new int Count { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [DispId(1610809344)]
        Application Application { [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809345)]
        FormControl Parent { [DispId(1610809345), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0)]
        SubForm this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    /// <summary>
    /// GroupedWorkspaces returns Workspace items from its indexer and a WorkspaceGroup from Parent.
    /// </summary>
    [ComImport, Guid("6142813E-ABE7-4507-9E8F-FE3AA9D5145D"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface GroupedWorkspaces : OrgCollection
    {
        [DispId(1610743808)]
        new int Count { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [DispId(1610809344)]
        Application Application { [DispId(1610809344), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809345)]
        WorkspaceGroup Parent { [DispId(1610809345), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0)]
        Workspace this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(1610809350), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }

    /// <summary>
    /// Properties derives from OrgDbCollection rather than OrgCollection and has no Application or
    /// Parent member. Its Create and IsItem use 1610874882 and 1610874883 (0x60040002 and
    /// 0x60040003), not the 1610809350 the other collections give IsItem, so ids cannot be copied
    /// from one interface to another.
    /// </summary>
    [ComImport, Guid("BE88E9BD-CB18-417B-AAF8-93852EAD40BA"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface Properties : OrgDbCollection
    {
        [DispId(1610743808)]
        new int Count { [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [TypeLibFunc(TypeLibFuncFlags.FRestricted), DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// DispId 0 is the default member, keyed by a VARIANT position or name like the other
        /// indexers.
        /// </summary>
        [DispId(0)]
        Property this[[In, MarshalAs(UnmanagedType.Struct)] object varItem] { [DispId(0), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Create returns the new Property. varValue is Optional, so a C# caller may leave it out;
        /// the compiler then passes Type.Missing, which the marshaler sends as a missing-argument
        /// VARIANT.
        /// </summary>
        [DispId(1610874882), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        Property Create([In, MarshalAs(UnmanagedType.BStr)] string bstrName, [In, Optional, MarshalAs(UnmanagedType.Struct)] object varValue);
        /// <summary>
        /// IsItem is declared after Create and takes the vtable slot after it; it returns whether
        /// varItem is in the collection.
        /// </summary>
        [DispId(1610874883), MethodImpl(MethodImplOptions.InternalCall)]
        bool IsItem([In, MarshalAs(UnmanagedType.Struct)] object varItem);
    }
}

namespace mscomctl
{
    using System.Runtime.InteropServices;

    // The Windows common controls' image list (MSCOMCTL.OCX) that ImageListClass implements.
    [ComImport, Guid("BB7D7D57-1591-46FA-B269-D9680EF0ACE5"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IImageList
    {
        /// <summary>
        /// ListImages returns the picture collection through DispId 1; the property shares its name
        /// with its type, which C# allows.
        /// </summary>
        [DispId(1)]
        ListImages ListImages { [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    [ComImport, Guid("791CAFC2-4161-4C01-9FF8-97AD890390ED"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ListImages
    {
        [DispId(1)]
        int Count { get; }
        /// <summary>
        /// The indexer is the default member (DispId 0) and takes Index as a VARIANT, so an int and
        /// a string go through the same parameter.
        /// </summary>
        [DispId(0)]
        ListImage this[[In, MarshalAs(UnmanagedType.Struct)] object Index] { [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    // One picture of an image list (055 reads its key).
    [ComImport, Guid("2C247F23-8591-11D1-B16A-00C0F0283628"), TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ListImage
    {
        /// <summary>
        /// Key is read through DispId 2 and marshaled from a BStr into a string.
        /// </summary>
        [DispId(2)]
        string Key { [return: MarshalAs(UnmanagedType.BStr)] get; }
    }

    // The image list control's coclass interface, as 055 casts the client's image lists to it.
    [ComImport, Guid("2C247F23-8591-11D1-B16A-00C0F0283629")]
    public interface ImageList : IImageList
    {
    }
}
