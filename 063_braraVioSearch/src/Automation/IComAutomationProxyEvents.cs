using System.Runtime.InteropServices;

namespace braraVio.Search.Automation
{
	/// <summary>
	/// The source (event) interface of the automation class; the class raises no events through it.
	/// </summary>
	[ComVisible(true), Guid(Application.EventsId), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface IComAutomationProxyEvents
	{
	}
}
