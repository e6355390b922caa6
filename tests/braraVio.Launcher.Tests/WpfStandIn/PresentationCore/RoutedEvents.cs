// Stand-in for WPF (PresentationCore), which Mono does not have: only the members the launcher
// reaches when it runs below its window.
namespace System.Windows
{
    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class RoutedEventArgs : EventArgs
    {
    }
}
