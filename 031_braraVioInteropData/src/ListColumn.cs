/*
 * Declares the COM contract for one list column as a dual interface, so each call goes through
 * either the vtable or IDispatch using the member's DispId. The column links upward to the
 * Application and to the ListColumns collection that contains it, and carries display settings
 * such as header text, width, decimals, alignment, font, image list and the bound DbServer Field.
 * ParserRequest, TitlePrq and FontPrq are each split into a SpecialName getter and setter that
 * share one DispId, because the getter returns an interface while the setter takes a VARIANT. The
 * interface is ComImport, so declaration order fixes the vtable slot order; members must not be
 * reordered, inserted or removed.
 */
namespace braraVio.Interop.Data {
    using global::System;
    using global::System.Runtime.CompilerServices;
    using global::System.Runtime.InteropServices;

    /// <summary>
    /// ListColumn interface
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("332E7154-6F7B-4BDF-BDA2-A0FA325DD8F3")]
    [ComImport]
    public interface ListColumn {
        /// <summary>
        /// _Oid
        /// </summary>
        [DispId(1610743808)]
        string _Oid {
            // The value comes back as a BSTR and is converted to a managed string; the restricted
            // flag keeps it away from macro languages, while managed code can still call it.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743808), TypeLibFunc(TypeLibFuncFlags.FRestricted)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Application
        /// </summary>
        [DispId(1610743809)]
        Application Application {
            // The interface pointer is wrapped in a runtime callable wrapper, and the runtime
            // reuses that wrapper for the same underlying COM object.
            [DispId(1610743809), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Parent
        /// </summary>
        [DispId(1610743810)]
        ListColumns Parent {
            // This reads the ListColumns collection, the same type whose indexer returns
            // ListColumn.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743810)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Drop
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743811)]
        void Drop();

        /// <summary>
        /// Field
        /// </summary>
        [DispId(1610743812)]
        braraVio.Interop.DbServer.Field Field {
            // The Field type belongs to the DbServer interop namespace, so this interface also
            // depends on that type's layout.
            [DispId(1610743812), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            // The setter shares DispId 1610743812 with the getter, which is how IDispatch pairs a
            // property get with its put; the value crosses as an interface pointer.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743812)]
            [param: In, MarshalAs(UnmanagedType.Interface)]
            set;
        }

        /// <summary>
        /// ParserRequest getter
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743814)]
        [return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.ParserRequest get_ParserRequest();

        /// <summary>
        /// ParserRequest1
        /// </summary>
        [DispId(1610743815)]
        braraVio.Interop.DbServer.ParserRequest ParserRequest1 {
            // This is a write-only, restricted and hidden member with its own DispId; unlike
            // set_ParserRequest, it takes the typed ParserRequest interface instead of a VARIANT.
            [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), DispId(1610743815)]
            [param: In, MarshalAs(UnmanagedType.Interface)]
            set;
        }

        /// <summary>
        /// HeaderText
        /// </summary>
        [DispId(1610743816)]
        string HeaderText {
            // The hidden flag only keeps the member out of type browsers; late-bound clients can
            // still call it.
            [DispId(1610743816), MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FHidden)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            // The managed string is copied into a newly allocated BSTR for the call, and a null
            // string crosses as a null BSTR.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743816), TypeLibFunc(TypeLibFuncFlags.FHidden)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Decimals
        /// </summary>
        [DispId(1610743818)]
        int Decimals {
            // The value is a plain 32-bit integer passed by value, and the managed side checks no
            // range.
            [DispId(1610743818), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            // The In attribute marks the value as input only, so nothing is copied back after the
            // call.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743818)]
            [param: In]
            set;
        }

        /// <summary>
        /// DefaultFont
        /// </summary>
        [DispId(1610743820)]
        bool DefaultFont {
            // In COM interop, bool is marshaled as VARIANT_BOOL by default, so true crosses as -1
            // and false as 0.
            [DispId(1610743820), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            // Font below has no setter, so apart from set_FontPrq this flag is the only
            // font-related value the column accepts directly.
            [DispId(1610743820), MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }

        /// <summary>
        /// Font
        /// </summary>
        [DispId(1610743822)]
        Font Font {
            // The property is read-only: callers get the Font object but cannot replace it through
            // this interface.
            [DispId(1610743822), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Align
        /// </summary>
        [DispId(1610743823)]
        OrgDataAlignEnum Align {
            // OrgDataAlignEnum crosses as its underlying integer, and a value outside the enum's
            // members is not rejected on the managed side.
            [DispId(1610743823), MethodImpl(MethodImplOptions.InternalCall)]
            get;
            // This is the write side of Align and uses the same DispId as the getter.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743823)]
            [param: In]
            set;
        }

        /// <summary>
        /// Width
        /// </summary>
        [DispId(1610743825)]
        int Width {
            // Width is a plain int; the managed side applies no unit conversion and no range
            // check.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743825)]
            get;
            // Like every setter in this interface, this one marks its value as In only.
            [DispId(1610743825), MethodImpl(MethodImplOptions.InternalCall)]
            [param: In]
            set;
        }

        /// <summary>
        /// ImageList
        /// </summary>
        [DispId(1610743827)]
        ImageList ImageList {
            // This returns the column's ImageList as an interface pointer; the setter below
            // replaces it.
            [DispId(1610743827), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            // Assigning passes the caller's ImageList interface pointer to the COM object.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743827)]
            [param: In, MarshalAs(UnmanagedType.Interface)]
            set;
        }

        /// <summary>
        /// Visible
        /// </summary>
        [DispId(1610743829)]
        bool Visible {
            // The property is read-only, and this interface has no member that sets a column's
            // visibility.
            [DispId(1610743829), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Name
        /// </summary>
        [DispId(1610743830)]
        string Name {
            // Name is both readable and writable as a BSTR, unlike Title, which only has a getter.
            [DispId(1610743830), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [DispId(1610743830), MethodImpl(MethodImplOptions.InternalCall)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Properties
        /// </summary>
        [DispId(1610743832)]
        Properties Properties {
            // This returns the Properties object as an interface pointer.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743832)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// ParserRequest setter
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743814)]
        void set_ParserRequest([In, MarshalAs(UnmanagedType.Struct)] object ppParserRequest);

        /// <summary>
        /// Title
        /// </summary>
        [DispId(1610743834)]
        string Title {
            // Title is read-only; the writable title-related members are StaticTitle and the
            // get_TitlePrq and set_TitlePrq pair, which share DispId 1610743835.
            [DispId(1610743834), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// TitlePrq getter
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743835)]
        [return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.ParserRequest get_TitlePrq();

        /// <summary>
        /// TitlePrq setter
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743835)]
        void set_TitlePrq([In, MarshalAs(UnmanagedType.Struct)] object ppTitlePrq);

        /// <summary>
        /// StaticTitle
        /// </summary>
        [DispId(1610743837)]
        string StaticTitle {
            // The getter and setter share DispId 1610743837, and both carry plain BSTR strings.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743837)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743837)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// Comment
        /// </summary>
        [DispId(1610743839)]
        string Comment {
            // Because it is restricted and hidden, macro languages and type browsers do not see
            // it, while managed callers can still use it.
            [DispId(1610743839), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall), DispId(1610743839)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// FontPrq getter
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743841)]
        [return: MarshalAs(UnmanagedType.Interface)]
        braraVio.Interop.DbServer.ParserRequest get_FontPrq();

        /// <summary>
        /// FontPrq setter
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1610743841)]
        void set_FontPrq([In, MarshalAs(UnmanagedType.Struct)] object ppFontPrq);

        /// <summary>
        /// ItemIndex
        /// </summary>
        [DispId(1610743843)]
        int ItemIndex {
            // ItemIndex is the last member, so members appended after it leave the existing vtable
            // slots unchanged.
            [DispId(1610743843), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }
}
