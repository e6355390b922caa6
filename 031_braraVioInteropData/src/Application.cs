// Declarations of the client's automation type library that the other files of this part and its
// callers use and that the part lacked: the Application coclass with its default interface, the
// TableLayout, ImageList and collection interfaces, and the .NET event interfaces of the source
// interfaces. Where this part's event providers implement an interface through add_/remove_
// methods, the interface declares those methods; where they declare events, it declares events.
namespace braraVio.Interop.Data
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using braraVio.Interop.DbServer;

    /// <summary>
    /// The CoClass attribute lets C# code write new Application(): the compiler creates an
    /// ApplicationClass and returns it typed as this interface. Because the interface also extends
    /// ApplicationEventsDisp_Event, the same reference carries both the _Application members and
    /// the add_/remove_ subscription methods.
    /// </summary>
    [ComImport, Guid("C287614A-12B8-4B47-AE14-256F2BCA73C1"), CoClass(typeof(ApplicationClass))]
    public interface Application : _Application, ApplicationEventsDisp_Event
    {
    }

    /// <summary>
    /// With no InterfaceType attribute, the runtime treats this interface as dual and calls it
    /// through the vtable, slot by slot in declaration order after the IDispatch methods. Moving,
    /// inserting or removing a member therefore shifts every later slot onto the wrong server
    /// method. The DispIds must also match the server's, since late-bound callers go by them.
    /// </summary>
    [ComImport, Guid("35DFA812-DCD8-4CB5-AF7C-DCF57000173C"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface _Application
    {
        /// <summary>
        /// The object comes back through a runtime-callable wrapper. Code that needs a COM object
        /// freed before garbage collection releases it with Marshal.ReleaseComObject, as
        /// GetTableWithCleanUp does with a Tables collection.
        /// </summary>
        [DispId(0x60020000)]
        Database Database { [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020001)]
        string Version { [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020002)]
        int ProcessId { get; }
        /// <summary>
        /// One DispId serves both the get and the set of ActiveTable. The next member uses
        /// 0x60020005, so 0x60020004 is not declared in this interface; the ids are kept exactly as
        /// given and are not renumbered to close the gap.
        /// </summary>
        [DispId(0x60020003)]
        Table ActiveTable { [return: MarshalAs(UnmanagedType.Interface)] get; [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        [DispId(0x60020005)]
        TableLayout ActiveTableLayout { [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020006)]
        TableLayouts TableLayouts { [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020007)]
        Workspaces Workspaces { [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020008)]
        WorkspaceGroups WorkspaceGroups { [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020009)]
        Fonts Fonts { [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002000A)]
        DefaultFonts DefaultFonts { [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002000B)]
        ImageLists ImageLists { [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002000C)]
        Macros Macros { [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// AdminRights defaults to default(OrgDbAdminRightsEnum), the enum's zero value, so a call
        /// with only the file name, user name and password sends 0 for it.
        /// </summary>
        [DispId(0x6002000D)]
        void OpenDatabase([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In] OrgDbAdminRightsEnum AdminRights = default);
        [DispId(0x6002000E)]
        void UseDatabase([In, MarshalAs(UnmanagedType.Interface)] Database pDatabase);
        [DispId(0x6002000F)]
        void ShowTable([In, MarshalAs(UnmanagedType.Interface)] Table pTable);
        /// <summary>
        /// Takes the same OrgDataCommandEnum values that the Command, CommandAvailable and
        /// CommandAvailableEx events carry as CommandId.
        /// </summary>
        [DispId(0x60020010)]
        void ExecuteCommand([In] OrgDataCommandEnum CommandId);
        [DispId(0x60020011)]
        void Refresh();
        [DispId(0x60020012)]
        void SetActiveWindow();
        [DispId(0x60020013)]
        void Quit();
    }

    /// <summary>
    /// ComEventInterface names the source dispinterface and ApplicationEventsDisp_EventProvider,
    /// the type the runtime uses to implement these methods on a COM object. ComVisible(false)
    /// keeps the interface out of exported type information. Since the interface declares methods
    /// and no events, C# code cannot use += here: a subscriber calls add_Timer or another add_
    /// method with a delegate, and detaches by calling the matching remove_ method with that
    /// delegate.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(ApplicationEventsDisp), typeof(ApplicationEventsDisp_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ApplicationEventsDisp_Event
    {
        /// <summary>
        /// Each add_/remove_ pair takes the ApplicationEventsDisp_ delegate of the same event name,
        /// so a handler's signature must match that delegate, ref and out modifiers included.
        /// </summary>
        void add_Timer(ApplicationEventsDisp_TimerEventHandler A_1);
        void remove_Timer(ApplicationEventsDisp_TimerEventHandler A_1);
        void add_CommandAvailable(ApplicationEventsDisp_CommandAvailableEventHandler A_1);
        void remove_CommandAvailable(ApplicationEventsDisp_CommandAvailableEventHandler A_1);
        void add_Command(ApplicationEventsDisp_CommandEventHandler A_1);
        void remove_Command(ApplicationEventsDisp_CommandEventHandler A_1);
        void add_DocTemplateSelected(ApplicationEventsDisp_DocTemplateSelectedEventHandler A_1);
        void remove_DocTemplateSelected(ApplicationEventsDisp_DocTemplateSelectedEventHandler A_1);
        void add_DocTypeSelected(ApplicationEventsDisp_DocTypeSelectedEventHandler A_1);
        void remove_DocTypeSelected(ApplicationEventsDisp_DocTypeSelectedEventHandler A_1);
        void add_DocSourceSelected(ApplicationEventsDisp_DocSourceSelectedEventHandler A_1);
        void remove_DocSourceSelected(ApplicationEventsDisp_DocSourceSelectedEventHandler A_1);
        void add_ActiveWorkspaceGroupChanged(ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler A_1);
        void remove_ActiveWorkspaceGroupChanged(ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler A_1);
        void add_ActiveWorkspaceChanged(ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1);
        void remove_ActiveWorkspaceChanged(ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1);
        void add_ActiveTableLayoutChanged(ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1);
        void remove_ActiveTableLayoutChanged(ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1);
        void add_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1);
        void remove_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1);
        /// <summary>
        /// The CommandAvailableEx delegate declares pbDontCare as out, so every handler attached
        /// here must assign it, while pbAvailable is ref and may be left as the host passed it.
        /// </summary>
        void add_CommandAvailableEx(ApplicationEventsDisp_CommandAvailableExEventHandler A_1);
        void remove_CommandAvailableEx(ApplicationEventsDisp_CommandAvailableExEventHandler A_1);
    }

    /// <summary>
    /// The same list as ApplicationEventsDisp_Event, pair for pair and in the same order, but for
    /// the dual source interface and its provider ApplicationEventsDual_EventProvider. An event
    /// added to or dropped from one list belongs in the other as well.
    /// </summary>
    [ComVisible(false), ComEventInterface(typeof(ApplicationEventsDual), typeof(ApplicationEventsDual_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ApplicationEventsDual_Event
    {
        void add_Timer(ApplicationEventsDual_TimerEventHandler A_1);
        void remove_Timer(ApplicationEventsDual_TimerEventHandler A_1);
        void add_CommandAvailable(ApplicationEventsDual_CommandAvailableEventHandler A_1);
        void remove_CommandAvailable(ApplicationEventsDual_CommandAvailableEventHandler A_1);
        void add_Command(ApplicationEventsDual_CommandEventHandler A_1);
        void remove_Command(ApplicationEventsDual_CommandEventHandler A_1);
        void add_DocTemplateSelected(ApplicationEventsDual_DocTemplateSelectedEventHandler A_1);
        void remove_DocTemplateSelected(ApplicationEventsDual_DocTemplateSelectedEventHandler A_1);
        void add_DocTypeSelected(ApplicationEventsDual_DocTypeSelectedEventHandler A_1);
        void remove_DocTypeSelected(ApplicationEventsDual_DocTypeSelectedEventHandler A_1);
        void add_DocSourceSelected(ApplicationEventsDual_DocSourceSelectedEventHandler A_1);
        void remove_DocSourceSelected(ApplicationEventsDual_DocSourceSelectedEventHandler A_1);
        void add_ActiveWorkspaceGroupChanged(ApplicationEventsDual_ActiveWorkspaceGroupChangedEventHandler A_1);
        void remove_ActiveWorkspaceGroupChanged(ApplicationEventsDual_ActiveWorkspaceGroupChangedEventHandler A_1);
        void add_ActiveWorkspaceChanged(ApplicationEventsDual_ActiveWorkspaceChangedEventHandler A_1);
        void remove_ActiveWorkspaceChanged(ApplicationEventsDual_ActiveWorkspaceChangedEventHandler A_1);
        void add_ActiveTableLayoutChanged(ApplicationEventsDual_ActiveTableLayoutChangedEventHandler A_1);
        void remove_ActiveTableLayoutChanged(ApplicationEventsDual_ActiveTableLayoutChangedEventHandler A_1);
        void add_MessageConfirmed(ApplicationEventsDual_MessageConfirmedEventHandler A_1);
        void remove_MessageConfirmed(ApplicationEventsDual_MessageConfirmedEventHandler A_1);
        void add_CommandAvailableEx(ApplicationEventsDual_CommandAvailableExEventHandler A_1);
        void remove_CommandAvailableEx(ApplicationEventsDual_CommandAvailableExEventHandler A_1);
    }

    /// <summary>
    /// pFormCtrl is passed in only, while the template text and the proceed flag are ref: the
    /// handler sees the host's current values, and whatever it assigns to them is marshaled back.
    /// Unlike the Command delegate's out flag, a handler here may leave both untouched.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_DocTemplateSelectedEventHandler([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocTemplate, [In, Out] ref bool pbProceed);
    /// <summary>
    /// pbstrClsId travels as a BStr in both directions, so any text a handler assigns replaces the
    /// value the host passed in.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_DocTypeSelectedEventHandler([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrClsId, [In, Out] ref bool pbProceed);
    [ComVisible(false)]
    public delegate void ApplicationEventsDisp_DocSourceSelectedEventHandler([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocSource, [In, Out] ref bool pbProceed);
    /// <summary>
    /// The Dual delegates repeat the Disp signatures parameter for parameter, so one method group
    /// converts to either type and can be attached to both event interfaces.
    /// </summary>
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_DocTemplateSelectedEventHandler([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocTemplate, [In, Out] ref bool pbProceed);
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_DocTypeSelectedEventHandler([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrClsId, [In, Out] ref bool pbProceed);
    [ComVisible(false)]
    public delegate void ApplicationEventsDual_DocSourceSelectedEventHandler([In, MarshalAs(UnmanagedType.Interface)] FormControl pFormCtrl, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string pbstrDocSource, [In, Out] ref bool pbProceed);
}
