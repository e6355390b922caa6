// Stand-in for WPF's System.Windows.Application (PresentationFramework; Mono has no WPF): no WPF
// application runs here, so there is no current one (035's database manager finds none), and a
// compiled view's XAML is not read (LoadComponent leaves the launcher's views as their
// constructors made them).
namespace System.Windows
{
    public class Application
    {
        public static Application Current { get; }

        public Window MainWindow { get; set; }

        public static void LoadComponent(object component, Uri resourceLocator)
        {
        }
    }
}
