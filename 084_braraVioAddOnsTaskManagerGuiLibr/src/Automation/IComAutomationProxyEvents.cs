using System.Runtime.InteropServices;

namespace braraVio.AddOns.TaskManager.Gui.Library.Automation
{
  /// <summary>
  /// The events interface (source interface) of the task manager's COM class. It raises no events
  /// of its own.
  /// </summary>
  [Guid(ComAutomationProxy._eventsId)]
  [ComVisible(true)]
  [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
  public interface IComAutomationProxyEvents
  {
  }
}
