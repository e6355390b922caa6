// Stand-in for the CRM client's ActiveTableLayoutChanged event: showing a table (ShowTable) makes
// its layout the active one, and the add-ons that follow the client hear of it.
namespace braraVio.Interop.Data
{
    using System.Collections.Generic;

    public partial class ApplicationClass
    {
        private readonly List<ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler> _activeTableLayoutChangedHandlers = new List<ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler>();

        public void add_ActiveTableLayoutChanged(ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1) => _activeTableLayoutChangedHandlers.Add(A_1);
        public void remove_ActiveTableLayoutChanged(ApplicationEventsDisp_ActiveTableLayoutChangedEventHandler A_1) => _activeTableLayoutChangedHandlers.Remove(A_1);

        private void NotifyActiveTableLayoutChanged()
        {
            foreach (var handler in _activeTableLayoutChangedHandlers.ToArray())
                handler();
        }
    }
}
