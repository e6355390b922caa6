// The client's Application coclass, the object that `new ApplicationClass()` and `new Application()`
// create; its members are those of _Application and of the event interface.
namespace braraVio.Interop.Data
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using braraVio.Interop.DbServer;

    /// <summary>
    /// ComImport with this Guid makes new ApplicationClass() create the COM object of that class
    /// id, which FCanCreate marks as creatable. ClassInterfaceType.None means no class interface is
    /// generated, so callers reach the object through _Application or the event interface. The
    /// ComSourceInterfaces string names the two source interfaces, each ended by \0, and a second
    /// \0 ends the list.
    /// </summary>
    [ComImport, Guid("43272E6A-A44D-4D08-A2C9-46A2C71FDD31"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [ComSourceInterfaces("braraVio.Interop.Data.ApplicationEventsDisp\0braraVio.Interop.Data.ApplicationEventsDual\0\0")]
    public class ApplicationClass : _Application, Application, ApplicationEventsDisp_Event
    {
        /// <summary>
        /// Each extern member implements the _Application member of the same name and signature and
        /// repeats its DispId. There is no body because the runtime forwards the call to the COM
        /// object. If a name, type or parameter list here drifts from the interface, the class no
        /// longer implements that member and the build fails.
        /// </summary>
        [DispId(0x60020000)]
        public virtual extern Database Database { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020001)]
        public virtual extern string Version { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x60020002)]
        public virtual extern int ProcessId { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The setter hands the Table to the server as an interface pointer. The get and the set
        /// share DispId 0x60020003, as they do in _Application.
        /// </summary>
        [DispId(0x60020003)]
        public virtual extern Table ActiveTable { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        [DispId(0x60020005)]
        public virtual extern TableLayout ActiveTableLayout { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020006)]
        public virtual extern TableLayouts TableLayouts { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020007)]
        public virtual extern Workspaces Workspaces { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020008)]
        public virtual extern WorkspaceGroups WorkspaceGroups { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x60020009)]
        public virtual extern Fonts Fonts { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002000A)]
        public virtual extern DefaultFonts DefaultFonts { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002000B)]
        public virtual extern ImageLists ImageLists { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(0x6002000C)]
        public virtual extern Macros Macros { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// This default is separate from the one on _Application. C# takes an optional argument's
        /// value from the static type of the call, so a call through ApplicationClass uses this
        /// default and a call through Application uses the interface's. Both are
        /// default(OrgDbAdminRightsEnum) and must stay equal for the two paths to agree.
        /// </summary>
        [DispId(0x6002000D)]
        public virtual extern void OpenDatabase([In, MarshalAs(UnmanagedType.BStr)] string bstrFileName, [In, MarshalAs(UnmanagedType.BStr)] string bstrUserName, [In, MarshalAs(UnmanagedType.BStr)] string bstrPassword, [In] OrgDbAdminRightsEnum AdminRights = default);
        [DispId(0x6002000E)]
        public virtual extern void UseDatabase([In, MarshalAs(UnmanagedType.Interface)] Database pDatabase);
        [DispId(0x6002000F)]
        public virtual extern void ShowTable([In, MarshalAs(UnmanagedType.Interface)] Table pTable);
        /// <summary>
        /// The command id goes in by value; handlers of the Command and CommandAvailable events
        /// receive values of the same enum as CommandId.
        /// </summary>
        [DispId(0x60020010)]
        public virtual extern void ExecuteCommand([In] OrgDataCommandEnum CommandId);
        [DispId(0x60020011)]
        public virtual extern void Refresh();
        [DispId(0x60020012)]
        public virtual extern void SetActiveWindow();
        [DispId(0x60020013)]
        public virtual extern void Quit();
        /// <summary>
        /// The add_ and remove_ methods carry no DispId because they implement
        /// ApplicationEventsDisp_Event. The runtime handles them through the event provider named
        /// by that interface's ComEventInterface attribute, which connects the delegates to the
        /// ApplicationEventsDisp source interface. Only the Disp event methods appear on this
        /// class, so handlers attached through it use the ApplicationEventsDisp_ delegate types.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_Timer(ApplicationEventsDisp_TimerEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_Timer(ApplicationEventsDisp_TimerEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_CommandAvailable(ApplicationEventsDisp_CommandAvailableEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_CommandAvailable(ApplicationEventsDisp_CommandAvailableEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_Command(ApplicationEventsDisp_CommandEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_Command(ApplicationEventsDisp_CommandEventHandler A_1);
        /// <summary>
        /// A DocTemplateSelected handler receives the form control together with the ref template
        /// and proceed values; whatever it assigns to the ref parameters is passed back to the
        /// host.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_DocTemplateSelected(ApplicationEventsDisp_DocTemplateSelectedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_DocTemplateSelected(ApplicationEventsDisp_DocTemplateSelectedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_DocTypeSelected(ApplicationEventsDisp_DocTypeSelectedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_DocTypeSelected(ApplicationEventsDisp_DocTypeSelectedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_DocSourceSelected(ApplicationEventsDisp_DocSourceSelectedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_DocSourceSelected(ApplicationEventsDisp_DocSourceSelectedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_ActiveWorkspaceGroupChanged(ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_ActiveWorkspaceGroupChanged(ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_ActiveWorkspaceChanged(ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_ActiveWorkspaceChanged(ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_ActiveTableLayoutChanged(ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_ActiveTableLayoutChanged(ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1);
        /// <summary>
        /// A CommandAvailableEx handler must assign pbDontCare, which its delegate declares out; in
        /// a multicast chain, the last handler's value is the one returned.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void add_CommandAvailableEx(ApplicationEventsDisp_CommandAvailableExEventHandler A_1);
        [MethodImpl(MethodImplOptions.InternalCall)] public virtual extern void remove_CommandAvailableEx(ApplicationEventsDisp_CommandAvailableExEventHandler A_1);
    }
}
