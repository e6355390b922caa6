// Stand-in: the members of the CRM client's interfaces that no caller of the stand-in uses (the
// client's macros and the other events). The stand-in draws
// no client window, so they are not part of it and throw NotSupportedException.
namespace braraVio.Interop.Data
{
    using System;

    public partial class ApplicationClass
    {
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
        void ApplicationEventsDisp_Event.add_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_MessageConfirmed(ApplicationEventsDisp_MessageConfirmedEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.add_CommandAvailableEx(ApplicationEventsDisp_CommandAvailableExEventHandler A_1) => throw NotSupported();
        void ApplicationEventsDisp_Event.remove_CommandAvailableEx(ApplicationEventsDisp_CommandAvailableExEventHandler A_1) => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed partial class TableLayoutImpl
    {
        void TableLayout.set_TitlePrq(object ppTitlePrq) => throw NotSupported();
        FormControls TableLayout.FormControls => throw NotSupported();
        ListColumns TableLayout.ListColumns => throw NotSupported();
        Properties TableLayout.Properties => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the CRM client stand-in.");
    }

    internal sealed partial class WorkspaceImpl
    {
        void Workspace.Drop() => throw NotSupported();
        void Workspace.SetIcon(string bstrFileName, int lIndex) => throw NotSupported();
        void Workspace.set_Permission(object ppPermission) => throw NotSupported();
        object Workspace.Icon => throw NotSupported();
        void Workspace.set_TitlePrq(object ppTitlePrq) => throw NotSupported();
        string Workspace.Comment { get => throw NotSupported(); set => throw NotSupported(); }
        void Workspace.set_ViewStatePrq(object ppPrq) => throw NotSupported();
        OrgDataGraphicsFormatEnum Workspace.GraphicsFormat => throw NotSupported();
        private static NotSupportedException NotSupported() => new NotSupportedException("Not part of the CRM client stand-in.");
    }
}
