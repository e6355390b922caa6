/*
 * Declares the managed view of a COM font object, so the runtime forwards each property access and
 * call on it to the COM object behind it. The interface is dual, so it serves both vtable and
 * IDispatch calls. As a ComImport interface, its member order fixes the vtable slots, and each
 * DispId serves late-bound calls, so reordering members or changing an id breaks calls into the
 * object. A read-write property uses one DispId for both accessors, and strings cross as BSTRs.
 */
namespace braraVio.Interop.Data;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[ComImport()]
[Guid("be03153f-73f0-4e12-9827-13b5543a4cdb")]
[TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
public interface Font
{
    /// <summary>
    /// Read-only; the returned COM interface pointer is wrapped and typed as Application.
    /// </summary>
    [DispId(1610743808)]
    Application Application
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743808)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get;
    }

    [DispId(1610743809)]
    string FaceName
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743809)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743809)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }

    [DispId(1610743811)]
    double Size
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743811)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743811)]
        [param: In]
        set;
    }

    [DispId(1610743813)]
    bool Bold
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743813)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743813)]
        [param: In]
        set;
    }

    [DispId(1610743815)]
    bool Italic
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743815)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743815)]
        [param: In]
        set;
    }

    [DispId(1610743817)]
    bool Underline
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743817)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743817)]
        [param: In]
        set;
    }

    /// <summary>
    /// A plain int passed through unchanged; nothing here checks its range or splits it into parts.
    /// </summary>
    [DispId(1610743819)]
    int Color
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743819)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743819)]
        [param: In]
        set;
    }

    /// <summary>
    /// Typed as object because it comes back as a bare IDispatch pointer, so callers need late
    /// binding or a cast to a known interface to use it.
    /// </summary>
    [DispId(1610743821)]
    object Parent
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743821)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        get;
    }

    [DispId(1610743822)]
    string Name
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743822)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743822)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }

    /// <summary>
    /// Void and argument-free; without PreserveSig, a failing HRESULT from the COM side surfaces as
    /// an exception.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1610743824)]
    void Drop();

    /// <summary>
    /// Both accessors carry the restricted and hidden type-library flags, which keep the property
    /// out of browsers and macro languages, though managed callers can still reach it here.
    /// </summary>
    [DispId(1610743825)]
    string Comment
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743825)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.BStr)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FRestricted | TypeLibFuncFlags.FHidden)]
        [DispId(1610743825)]
        [param: In]
        [param: MarshalAs(UnmanagedType.BStr)]
        set;
    }

    /// <summary>
    /// Read-only, so only a getter occupies this member's place in the vtable.
    /// </summary>
    [DispId(1610743827)]
    int ItemIndex
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1610743827)]
        get;
    }
}
