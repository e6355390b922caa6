// Stand-in for WPF's window and control types (PresentationFramework; Mono has no WPF): enough for
// a class that holds windows (111's Server, 079's repository) to load, so its work below the
// windows runs, and for the launcher (048) to run its views: nothing is built or drawn; a window
// that is shown gets its Loaded event and closes.
namespace System.Windows
{
    public class FrameworkElement
    {
        // Registered, so 111's Server leaves the language as it is (it overrides it only when WPF has none).
        public static readonly DependencyProperty LanguageProperty = DependencyProperty.Register("Language", typeof(object), typeof(FrameworkElement));

        public object DataContext { get; set; }

        public event RoutedEventHandler Loaded;

        protected void OnLoaded() => Loaded?.Invoke(this, new RoutedEventArgs());
    }

    public class FrameworkPropertyMetadata : PropertyMetadata
    {
        public FrameworkPropertyMetadata(object defaultValue) : base(defaultValue)
        {
        }
    }

    public class Window : FrameworkElement
    {
        // virtual, as the launcher's views implement their interface's Title through it
        public virtual string Title { get; set; }

        public bool? ShowDialog()
        {
            OnLoaded();
            return false;
        }

        public void Close()
        {
        }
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

    public class CheckBox
    {
    }

    public class DatePicker
    {
    }

    public class DockPanel
    {
    }

    public class Expander
    {
    }

    public class GroupBox
    {
    }

    public class Image
    {
    }

    public class ListBox
    {
    }

    public class RadioButton
    {
    }

    public class TextBlock
    {
    }

    public class TextBox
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
