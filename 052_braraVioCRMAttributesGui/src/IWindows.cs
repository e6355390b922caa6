/*
 * Declares a COM dispatch interface for opening attribute windows, where each window operation has
 * one overload taking an Application and one without, next to an Initialize method that takes an
 * Application.
 */
using System.Runtime.InteropServices;
using braraVio.Interop.Data;

namespace braraVio.CRM.Attributes.Gui
{
    /// <summary>
    /// COM clients find this interface by this GUID and call its members late-bound by DispId, so
    /// changing either one breaks existing callers.
    /// </summary>
    [Guid("AEA4833B-16A7-4177-8D62-639908341DA7")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IWindows
    {
        [DispId(1)]
        void AddAttributesWindow(Application application);
        [DispId(2)]
        void EditAttributesWindow(Application application);
        [DispId(3)]
        void AttributeSetsWindow(Application application);
        
        [DispId(4)]
        void Initialize(Application application);
        [DispId(5)]
        void AddAttributesWindow();
        [DispId(6)]
        void EditAttributesWindow();
        [DispId(7)]
        void AttributeSetsWindow();
    }
}
