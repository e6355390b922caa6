// Stand-in: the members of the CRM client's interfaces that no caller of the stand-in uses (the
// client's layouts, workspaces, fonts, image lists, macros and the other events). The stand-in draws
// no client window, so they are not part of it and throw NotSupportedException.
namespace braraVio.Interop.Data
{
    using System;

    public partial class ApplicationClass
    {
        TableLayout _Application.ActiveTableLayout => throw NotSupported();
        TableLayouts _Application.TableLayouts => throw NotSupported();
        Workspaces _Application.Workspaces => throw NotSupported();
        WorkspaceGroups _Application.WorkspaceGroups => throw NotSupported();
        Fonts _Application.Fonts => throw NotSupported();
        DefaultFonts _Application.DefaultFonts => throw NotSupported();
        ImageLists _Application.ImageLists => throw NotSupported();
        Macros _Application.Macros => throw NotSupported();
        void ApplicationEventsDisp_Event.add_Timer(ApplicationEventsDisp_TimerEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_Timer(ApplicationEventsDisp_TimerEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_CommandAvailable(ApplicationEventsDisp_CommandAvailableEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_CommandAvailable(ApplicationEventsDisp_CommandAvailableEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_DocTemplateSelected(ApplicationEventsDisp_DocTemplateSelectedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_DocTemplateSelected(ApplicationEventsDisp_DocTemplateSelectedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_DocTypeSelected(ApplicationEventsDisp_DocTypeSelectedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_DocTypeSelected(ApplicationEventsDisp_DocTypeSelectedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_DocSourceSelected(ApplicationEventsDisp_DocSourceSelectedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_DocSourceSelected(ApplicationEventsDisp_DocSourceSelectedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_ActiveWorkspaceGroupChanged(ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_ActiveWorkspaceGroupChanged(ApplicationEventsDisp_ActiveWorkspaceGroupChangedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_ActiveWorkspaceChanged(ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_ActiveWorkspaceChanged(ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_ActiveTableLayoutChanged(ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_ActiveTableLayoutChanged(ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_CommandAvailableEx(ApplicationEventsDisp_CommandAvailableExEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_CommandAvailableEx(ApplicationEventsDisp_CommandAvailableExEventHandler A_1) => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the CRM client stand-in.");
    }
}
