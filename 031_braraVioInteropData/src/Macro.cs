/*
 * Declares the COM contract for one macro as a dual interface that links to its Application and to
 * its Macros collection. It exposes Run and Drop, which take no arguments and return nothing; as
 * with any COM call, a failing HRESULT surfaces as an exception. The icon members work together:
 * SetIcon takes a BSTR file name with an optional index and large-icon flag that default to 0 and
 * false, SaveIcon takes a file name, Icon returns a late-bound object, and HasIcon and
 * GraphicsFormat are read-only. Declaration order fixes the vtable slots, so members must stay in
 * place.
 */
namespace braraVio.Interop.Data {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Macro - Macro interface
    /// </summary>
    [Guid("A193A658-908B-4DB6-95CB-998627358188")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface Macro {
        /// <summary>
        /// Application
        /// </summary>
        [DispId(1610743808)]
        Application Application {
            // The Application interface pointer is wrapped in a runtime callable wrapper.
            [DispId(1610743808), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Parent
        /// </summary>
        [DispId(1610743809)]
        Macros Parent {
            // The parent is typed as the Macros collection interface.
            [DispId(1610743809), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        /// <summary>
        /// Drop
        /// </summary>
        [DispId(1610743810)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Drop();

        /// <summary>
        /// Name
        /// </summary>
        [DispId(1610743811)]
        string Name {
            // Name has no setter here, so this interface cannot rename a macro.
            [DispId(1610743811), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
        }

        /// <summary>
        /// Description
        /// </summary>
        [DispId(1610743812)]
        string Description {
            // Description is read and written as a BSTR through one DispId.
            [DispId(1610743812), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            // The managed string is copied into a BSTR, and the In attribute means nothing is
            // copied back.
            [DispId(1610743812), MethodImpl(MethodImplOptions.InternalCall)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// InMenu
        /// </summary>
        [DispId(1610743814)]
        bool InMenu {
            // InMenu is a VARIANT_BOOL property with both a getter and a setter.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743814)]
            get;
            // The setter shares DispId 1610743814 with the getter.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743814)]
            [param: In]
            set;
        }

        /// <summary>
        /// Run
        /// </summary>
        [DispId(1610743816)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Run();

        /// <summary>
        /// SetIcon
        /// </summary>
        [DispId(1610743817)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetIcon([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In] int lIndex = 0, [In] bool bLargeIcon = false);

        /// <summary>
        /// Icon
        /// </summary>
        [DispId(1610743818)]
        object Icon {
            // The value is marshaled as IDispatch into a plain object, so callers need late
            // binding or a cast to a known interface to use it.
            [DispId(1610743818), MethodImpl(MethodImplOptions.InternalCall)]
            [return: MarshalAs(UnmanagedType.IDispatch)]
            get;
        }

        /// <summary>
        /// SaveIcon
        /// </summary>
        [DispId(1610743819)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SaveIcon([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName);

        /// <summary>
        /// HasIcon
        /// </summary>
        [DispId(1610743820)]
        bool HasIcon {
            // This is a read-only boolean flag on its own DispId.
            [MethodImpl(MethodImplOptions.InternalCall), DispId(1610743820)]
            get;
        }

        /// <summary>
        /// Comment
        /// </summary>
        [DispId(1610743821)]
        string Comment {
            // Both accessors carry the restricted and hidden flags, so the whole property is kept
            // from macro languages and type browsers.
            [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall), DispId(1610743821)]
            [return: MarshalAs(UnmanagedType.BStr)]
            get;
            // The setter takes a BSTR and is In only, like the other setters here.
            [DispId(1610743821), TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall)]
            [param: In, MarshalAs(UnmanagedType.BStr)]
            set;
        }

        /// <summary>
        /// ItemIndex
        /// </summary>
        [DispId(1610743823)]
        int ItemIndex {
            // ItemIndex is read-only.
            [DispId(1610743823), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// GraphicsFormat
        /// </summary>
        [DispId(1610743824)]
        OrgDataGraphicsFormatEnum GraphicsFormat {
            // GraphicsFormat is read-only and returns an enum as its underlying integer; as the
            // last slot, it lets new members be appended without shifting earlier ones.
            [DispId(1610743824), MethodImpl(MethodImplOptions.InternalCall)]
            get;
        }
    }
}
