// Stand-in for WPF's routed event types (PresentationCore; Mono has no WPF): the handler and the
// arguments of a framework element's Loaded event, which the launcher's views (048) handle.
namespace System.Windows
{
    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class RoutedEventArgs : EventArgs
    {
    }
}
