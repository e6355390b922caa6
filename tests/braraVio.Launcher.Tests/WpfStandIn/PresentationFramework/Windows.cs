// Stand-in for WPF (PresentationFramework), which Mono does not have: only the members the
// launcher reaches when it runs below its window. Nothing is drawn: a window that is shown gets
// its Loaded event and closes, and a message box writes its text to the error output and answers
// as a box closed without a choice does.
namespace System.Windows
{
    public enum MessageBoxButton { OK = 0, OKCancel = 1, YesNoCancel = 3, YesNo = 4 }

    public enum MessageBoxImage { None = 0, Hand = 16, Stop = 16, Error = 16, Question = 32, Exclamation = 48, Warning = 48, Asterisk = 64, Information = 64 }

    public enum MessageBoxResult { None = 0, OK = 1, Cancel = 2, Yes = 6, No = 7 }

    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            Console.Error.WriteLine($"[{icon}] {caption}{Environment.NewLine}{messageBoxText}");
            return button switch
            {
                MessageBoxButton.OK => MessageBoxResult.OK,
                MessageBoxButton.YesNo => MessageBoxResult.No,
                _ => MessageBoxResult.Cancel
            };
        }
    }

    public class Application
    {
        public static void LoadComponent(object component, Uri resourceLocator)
        {
        }
    }

    public class FrameworkElement
    {
        public object DataContext { get; set; }

        public event RoutedEventHandler Loaded;

        protected void OnLoaded() => Loaded?.Invoke(this, new RoutedEventArgs());
    }

    public class Window : FrameworkElement
    {
        // virtual, as the views implement their interface's Title through it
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
