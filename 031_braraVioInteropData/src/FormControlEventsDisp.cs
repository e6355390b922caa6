/*
 * Declares the IDispatch event interface of the form control, plus a delegate matching Changed
 * that is kept invisible to COM. Calls arrive by DispIds 1 to 4, so the ids, not member order,
 * must match the source, and PreserveSig stops HRESULTs from turning into exceptions.
 */
namespace braraVio.Interop.Data;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[ComVisible(false)]
public delegate void FormControlEventsDisp_ChangedEventHandler();

[ComImport()]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
[Guid("a8a79924-07f0-49ea-8151-43c476ef192e")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
public interface FormControlEventsDisp
{
    /// <summary>
    /// Both arguments are in/out, so a handler's changes to the string and the bool are marshaled
    /// back to the caller.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
    [DispId(1)]
    void DocTemplateSelected([In][Out][MarshalAs(UnmanagedType.BStr)] ref string pbstrDocTemplate, [In][Out] ref bool pbProceed);

    [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
    [DispId(2)]
    void DocTypeSelected([In][Out][MarshalAs(UnmanagedType.BStr)] ref string pbstrClsId, [In][Out] ref bool pbProceed);

    [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
    [DispId(3)]
    void DocSourceSelected([In][Out][MarshalAs(UnmanagedType.BStr)] ref string pbstrDocSource, [In][Out] ref bool pbProceed);

    [MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)]
    [DispId(4)]
    void Changed();
}
