// Stand-in for WPF's window types (PresentationFramework; Mono has no WPF): enough for a class that
// holds a window (111's Server, whose window holds a tree, buttons and a grid) to load, so its work
// below the window runs. The windows themselves are followed through the code: nothing here builds
// or draws one.
namespace System.Windows
{
    public class FrameworkElement
    {
        // Registered, so 111's Server leaves the language as it is (it overrides it only when WPF has none).
        public static readonly DependencyProperty LanguageProperty = DependencyProperty.Register("Language", typeof(object), typeof(FrameworkElement));
    }

    public class FrameworkPropertyMetadata : PropertyMetadata
    {
        public FrameworkPropertyMetadata(object defaultValue) : base(defaultValue)
        {
        }
    }

    public class Window : FrameworkElement
    {
    }
}

namespace System.Windows.Controls
{
    public class TreeView
    {
    }

    public class Button
    {
    }

    public class DataGrid
    {
    }
}

namespace System.Windows.Markup
{
    // Implemented by a compiled window whose styles hold event setters.
    public interface IStyleConnector
    {
        void Connect(int connectionId, object target);
    }
}
