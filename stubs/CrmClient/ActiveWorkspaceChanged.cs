// Stand-in for the CRM client's ActiveWorkspaceChanged event: the add-ins that follow the client's
// workspaces (100's alarm repository) subscribe to it. The stand-in draws no desktop and has no
// workspace to switch to, so it keeps the handlers and never raises the event.
namespace braraVio.Interop.Data
{
    using System.Collections.Generic;

    public partial class ApplicationClass
    {
        private readonly List<ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler> _activeWorkspaceChangedHandlers = new List<ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler>();

        public void add_ActiveWorkspaceChanged(ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1) => _activeWorkspaceChangedHandlers.Add(A_1);
        public void remove_ActiveWorkspaceChanged(ApplicationEventsDisp_ActiveWorkspaceChangedEventHandler A_1) => _activeWorkspaceChangedHandlers.Remove(A_1);
    }
}
