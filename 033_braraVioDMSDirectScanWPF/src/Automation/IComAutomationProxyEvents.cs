using System.Runtime.InteropServices;

namespace braraVio.DMS_DirectScanWPF.Automation
{
    /// <summary>
    /// The event interface that Application names as its COM source interface; the scan program
    /// raises no events to its callers.
    /// </summary>
    [ComVisible(true)]
    [Guid(Application.EventsId)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IComAutomationProxyEvents
    {
    }
}
