/*
 * Declares the IUnknown-based, automation-compatible form of the same events, with a matching
 * Changed delegate hidden from COM. With no DispIds, calls go through the vtable, so member order
 * fixes each slot and must not change.
 */
namespace braraVio.Interop.Data;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[ComVisible(false)]
public delegate void FormControlEventsDual_ChangedEventHandler();

[ComImport()]
[Guid("1658331a-7f66-4296-b6c5-528c57a7e7d3")]
[TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FOleAutomation)]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
public interface FormControlEventsDual
{
    /// <summary>
    /// Unlike the dispatch interface, PreserveSig is not set here, so a failing HRESULT becomes an
    /// exception.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    void DocTemplateSelected([In][Out][MarshalAs(UnmanagedType.BStr)] ref string pbstrDocTemplate, [In][Out] ref bool pbProceed);

    [MethodImpl(MethodImplOptions.InternalCall)]
    void DocTypeSelected([In][Out][MarshalAs(UnmanagedType.BStr)] ref string pbstrClsId, [In][Out] ref bool pbProceed);

    [MethodImpl(MethodImplOptions.InternalCall)]
    void DocSourceSelected([In][Out][MarshalAs(UnmanagedType.BStr)] ref string pbstrDocSource, [In][Out] ref bool pbProceed);

    [MethodImpl(MethodImplOptions.InternalCall)]
    void Changed();
}
