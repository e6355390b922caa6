using System.Runtime.InteropServices;

namespace braraVio.CRM.Protocol.Automation
{
    /// <summary>
    /// What the CRM client and a second start of the handler call: the client connects with
    /// Initialize and hands its process id (OrgDataPID); Open navigates to a braravio:// link.
    /// </summary>
    [ComVisible(true), Guid(ComAutomationProxy.InterfaceId)]
    public interface IComAutomationProxy
    {
        void Initialize(Interop.Data.Application data);

        void Open(string url);

        int OrgDataPID { get; set; }
    }

    /// <summary>
    /// The source (event) interface of the automation class; it raises no events through it.
    /// </summary>
    [ComVisible(true), Guid(ComAutomationProxy.EventsId), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IComAutomationProxyEvents
    {
    }
}
