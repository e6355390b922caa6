// Stand-in for WPF (PresentationFramework), which Mono does not have: the types that 035's
// database manager names below its window. No WPF application runs here, so there is no current
// one.
namespace System.Windows
{
    public class Application
    {
        public static Application Current { get; }

        public Window MainWindow { get; set; }
    }

    public class Window
    {
    }
}
