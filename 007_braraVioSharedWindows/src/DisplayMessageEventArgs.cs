/*
 * Holds one IMessage in a settable property, to be passed along with an event.
 */
using braraVio.Common.Contracts.Messaging;


namespace braraVio.Shared.Windows
{
  public class DisplayMessageEventArgs
  {
    public IMessage Message { get; set; }
  }
}
